<ZENLELIXDetAppActivation>
	<ProgName>Detailer</ProgName>
	<ProgVersion>1.0</ProgVersion>
	<DateStamp>2026-12-15</DateStamp>
	<DataBaseUnits>3</DataBaseUnits>
	<PresentUnits>3</PresentUnits>
	<DesignCodes>ACI 318-05</DesignCodes>
	<DesignUnits>Kip-in</DesignUnits>
</ZENLELIXDetAppActivation>
