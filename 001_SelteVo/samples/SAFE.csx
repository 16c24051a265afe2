<ZENLELIXDetAppActivation>
	<ProgName>SAFE</ProgName>
	<ProgVersion>1.0</ProgVersion>
	<DateStamp>2026-12-15</DateStamp>
	<DataBaseUnits>3</DataBaseUnits>
	<PresentUnits>3</PresentUnits>
	<DesignCodes>ACI 318-05</DesignCodes>
	<DesignUnits>Kip-in</DesignUnits>
</ZENLELIXDetAppActivation>
<SAFEDetailingModel>
	<GridSystems2D>
		<GridSystem2D>
			<SysType>Ortho</SysType>
			<GridLines2D>
				<GridLine2D>
					<Caption>A</Caption>
					<Direction>X</Direction>
					<Cord>0</Cord>
					<CLine>
						<Pt1 X="0" Y="-57.6" />
						<Pt2 X="0" Y="388.8" />
					</CLine>
					<CLGlobal>
						<Pt1 X="0" Y="-57.6" />
						<Pt2 X="0" Y="388.8" />
					</CLGlobal>
				</GridLine2D>
				<GridLine2D>
					<Caption>B</Caption>
					<Direction>X</Direction>
					<Cord>240</Cord>
					<CLine>
						<Pt1 X="240" Y="-57.6" />
						<Pt2 X="240" Y="388.8" />
					</CLine>
					<CLGlobal>
						<Pt1 X="240" Y="-57.6" />
						<Pt2 X="240" Y="388.8" />
					</CLGlobal>
				</GridLine2D>
				<GridLine2D>
					<Caption>C</Caption>
					<Direction>X</Direction>
					<Cord>480</Cord>
					<CLine>
						<Pt1 X="480" Y="-57.6" />
						<Pt2 X="480" Y="388.8" />
					</CLine>
					<CLGlobal>
						<Pt1 X="480" Y="-57.6" />
						<Pt2 X="480" Y="388.8" />
					</CLGlobal>
				</GridLine2D>
				<GridLine2D>
					<Caption>1</Caption>
					<Direction>Y</Direction>
					<Cord>0</Cord>
					<CLine>
						<Pt1 X="-57.6" Y="0" />
						<Pt2 X="508.8" Y="0" />
					</CLine>
					<CLGlobal>
						<Pt1 X="-57.6" Y="0" />
						<Pt2 X="508.8" Y="0" />
					</CLGlobal>
				</GridLine2D>
				<GridLine2D>
					<Caption>2</Caption>
					<Direction>Y</Direction>
					<Cord>360</Cord>
					<CLine>
						<Pt1 X="-57.6" Y="360" />
						<Pt2 X="508.8" Y="360" />
					</CLine>
					<CLGlobal>
						<Pt1 X="-57.6" Y="360" />
						<Pt2 X="508.8" Y="360" />
					</CLGlobal>
				</GridLine2D>
			</GridLines2D>
		</GridSystem2D>
	</GridSystems2D>
	<SDSlabOutlines>
		<SDSlabOutline>
			<ModelID>1</ModelID>
			<Caption>S1</Caption>
			<SectionType>Suspended</SectionType>
			<SectionID>SLAB9</SectionID>
			<Thickness>9</Thickness>
			<RCMaterialProps>
				<ConcFc>4</ConcFc>
				<RebarFy>60</RebarFy>
				<RebarFys>60</RebarFys>
				<CoverT>1</CoverT>
				<CoverB>1</CoverB>
				<CoverS>1</CoverS>
			</RCMaterialProps>
			<MidPlane>
				<Pt>0,0</Pt>
				<Pt>480,0</Pt>
				<Pt>480,360</Pt>
				<Pt>0,360</Pt>
			</MidPlane>
		</SDSlabOutline>
	</SDSlabOutlines>
	<SDSlabOpenings>
		<SDOpeningOutline>
			<ModelID>2</ModelID>
			<IDName>O1</IDName>
			<MidPlane>
				<Pt>330,150</Pt>
				<Pt>378,150</Pt>
				<Pt>378,198</Pt>
				<Pt>330,198</Pt>
			</MidPlane>
		</SDOpeningOutline>
	</SDSlabOpenings>
	<SDRCBeams>
		<SDRCBeam>
			<ModelID>11</ModelID>
			<IDName>B1</IDName>
			<Caption>B1</Caption>
			<Pt1>0,0</Pt1>
			<Pt2>240,0</Pt2>
			<OffsetZ>0</OffsetZ>
			<RCMaterialProps>
				<ConcFc>4</ConcFc>
				<RebarFy>60</RebarFy>
				<RebarFys>60</RebarFys>
				<CoverT>1.5</CoverT>
				<CoverB>1.5</CoverB>
				<CoverS>1.5</CoverS>
			</RCMaterialProps>
			<SDBeamXS>
				<IDName>B12X24</IDName>
				<ShapeID>Rectangular</ShapeID>
				<Depth>24</Depth>
				<TopB>12</TopB>
			</SDBeamXS>
			<SDBeamDesignPoints>
				<SDBeamDesignPoint>
					<X>0</X>
					<Y>0</Y>
					<AstTop>1.8</AstTop>
					<AstBot>0.4</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
				<SDBeamDesignPoint>
					<X>60</X>
					<Y>0</Y>
					<AstTop>0.5</AstTop>
					<AstBot>1.2</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
				<SDBeamDesignPoint>
					<X>120</X>
					<Y>0</Y>
					<AstTop>0.4</AstTop>
					<AstBot>1.6</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
				<SDBeamDesignPoint>
					<X>180</X>
					<Y>0</Y>
					<AstTop>0.5</AstTop>
					<AstBot>1.2</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
				<SDBeamDesignPoint>
					<X>240</X>
					<Y>0</Y>
					<AstTop>1.8</AstTop>
					<AstBot>0.4</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
			</SDBeamDesignPoints>
		</SDRCBeam>
		<SDRCBeam>
			<ModelID>12</ModelID>
			<IDName>B2</IDName>
			<Caption>B2</Caption>
			<Pt1>240,0</Pt1>
			<Pt2>480,0</Pt2>
			<OffsetZ>0</OffsetZ>
			<RCMaterialProps>
				<ConcFc>4</ConcFc>
				<RebarFy>60</RebarFy>
				<RebarFys>60</RebarFys>
				<CoverT>1.5</CoverT>
				<CoverB>1.5</CoverB>
				<CoverS>1.5</CoverS>
			</RCMaterialProps>
			<SDBeamXS>
				<IDName>B12X24</IDName>
				<ShapeID>Rectangular</ShapeID>
				<Depth>24</Depth>
				<TopB>12</TopB>
			</SDBeamXS>
			<SDBeamDesignPoints>
				<SDBeamDesignPoint>
					<X>240</X>
					<Y>0</Y>
					<AstTop>1.8</AstTop>
					<AstBot>0.4</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
				<SDBeamDesignPoint>
					<X>300</X>
					<Y>0</Y>
					<AstTop>0.5</AstTop>
					<AstBot>1.2</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
				<SDBeamDesignPoint>
					<X>360</X>
					<Y>0</Y>
					<AstTop>0.4</AstTop>
					<AstBot>1.6</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
				<SDBeamDesignPoint>
					<X>420</X>
					<Y>0</Y>
					<AstTop>0.5</AstTop>
					<AstBot>1.2</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
				<SDBeamDesignPoint>
					<X>480</X>
					<Y>0</Y>
					<AstTop>1.8</AstTop>
					<AstBot>0.4</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
			</SDBeamDesignPoints>
		</SDRCBeam>
		<SDRCBeam>
			<ModelID>13</ModelID>
			<IDName>B3</IDName>
			<Caption>B3</Caption>
			<Pt1>0,360</Pt1>
			<Pt2>240,360</Pt2>
			<OffsetZ>0</OffsetZ>
			<RCMaterialProps>
				<ConcFc>4</ConcFc>
				<RebarFy>60</RebarFy>
				<RebarFys>60</RebarFys>
				<CoverT>1.5</CoverT>
				<CoverB>1.5</CoverB>
				<CoverS>1.5</CoverS>
			</RCMaterialProps>
			<SDBeamXS>
				<IDName>B12X24</IDName>
				<ShapeID>Rectangular</ShapeID>
				<Depth>24</Depth>
				<TopB>12</TopB>
			</SDBeamXS>
			<SDBeamDesignPoints>
				<SDBeamDesignPoint>
					<X>0</X>
					<Y>360</Y>
					<AstTop>1.8</AstTop>
					<AstBot>0.4</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
				<SDBeamDesignPoint>
					<X>60</X>
					<Y>360</Y>
					<AstTop>0.5</AstTop>
					<AstBot>1.2</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
				<SDBeamDesignPoint>
					<X>120</X>
					<Y>360</Y>
					<AstTop>0.4</AstTop>
					<AstBot>1.6</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
				<SDBeamDesignPoint>
					<X>180</X>
					<Y>360</Y>
					<AstTop>0.5</AstTop>
					<AstBot>1.2</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
				<SDBeamDesignPoint>
					<X>240</X>
					<Y>360</Y>
					<AstTop>1.8</AstTop>
					<AstBot>0.4</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
			</SDBeamDesignPoints>
		</SDRCBeam>
		<SDRCBeam>
			<ModelID>14</ModelID>
			<IDName>B4</IDName>
			<Caption>B4</Caption>
			<Pt1>240,360</Pt1>
			<Pt2>480,360</Pt2>
			<OffsetZ>0</OffsetZ>
			<RCMaterialProps>
				<ConcFc>4</ConcFc>
				<RebarFy>60</RebarFy>
				<RebarFys>60</RebarFys>
				<CoverT>1.5</CoverT>
				<CoverB>1.5</CoverB>
				<CoverS>1.5</CoverS>
			</RCMaterialProps>
			<SDBeamXS>
				<IDName>B12X24</IDName>
				<ShapeID>Rectangular</ShapeID>
				<Depth>24</Depth>
				<TopB>12</TopB>
			</SDBeamXS>
			<SDBeamDesignPoints>
				<SDBeamDesignPoint>
					<X>240</X>
					<Y>360</Y>
					<AstTop>1.8</AstTop>
					<AstBot>0.4</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
				<SDBeamDesignPoint>
					<X>300</X>
					<Y>360</Y>
					<AstTop>0.5</AstTop>
					<AstBot>1.2</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
				<SDBeamDesignPoint>
					<X>360</X>
					<Y>360</Y>
					<AstTop>0.4</AstTop>
					<AstBot>1.6</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
				<SDBeamDesignPoint>
					<X>420</X>
					<Y>360</Y>
					<AstTop>0.5</AstTop>
					<AstBot>1.2</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
				<SDBeamDesignPoint>
					<X>480</X>
					<Y>360</Y>
					<AstTop>1.8</AstTop>
					<AstBot>0.4</AstBot>
					<AstShear>0.02</AstShear>
				</SDBeamDesignPoint>
			</SDBeamDesignPoints>
		</SDRCBeam>
	</SDRCBeams>
	<SDRCColumns>
		<RCColumn>
			<ModelID>21</ModelID>
			<IDName>C1</IDName>
			<Caption>C1</Caption>
			<Center>0,0</Center>
			<Height>144</Height>
			<Location>Below</Location>
			<SDBeamXS>
				<IDName>C18X18</IDName>
				<ShapeID>Rectangular</ShapeID>
				<Depth>18</Depth>
				<TopB>18</TopB>
			</SDBeamXS>
		</RCColumn>
		<RCColumn>
			<ModelID>22</ModelID>
			<IDName>C2</IDName>
			<Caption>C2</Caption>
			<Center>240,0</Center>
			<Height>144</Height>
			<Location>Below</Location>
			<SDBeamXS>
				<IDName>C18X18</IDName>
				<ShapeID>Rectangular</ShapeID>
				<Depth>18</Depth>
				<TopB>18</TopB>
			</SDBeamXS>
		</RCColumn>
		<RCColumn>
			<ModelID>23</ModelID>
			<IDName>C3</IDName>
			<Caption>C3</Caption>
			<Center>480,0</Center>
			<Height>144</Height>
			<Location>Below</Location>
			<SDBeamXS>
				<IDName>C18X18</IDName>
				<ShapeID>Rectangular</ShapeID>
				<Depth>18</Depth>
				<TopB>18</TopB>
			</SDBeamXS>
		</RCColumn>
		<RCColumn>
			<ModelID>24</ModelID>
			<IDName>C4</IDName>
			<Caption>C4</Caption>
			<Center>0,360</Center>
			<Height>144</Height>
			<Location>Below</Location>
			<SDBeamXS>
				<IDName>C18X18</IDName>
				<ShapeID>Rectangular</ShapeID>
				<Depth>18</Depth>
				<TopB>18</TopB>
			</SDBeamXS>
		</RCColumn>
		<RCColumn>
			<ModelID>25</ModelID>
			<IDName>C5</IDName>
			<Caption>C5</Caption>
			<Center>240,360</Center>
			<Height>144</Height>
			<Location>Below</Location>
			<SDBeamXS>
				<IDName>C18X18</IDName>
				<ShapeID>Rectangular</ShapeID>
				<Depth>18</Depth>
				<TopB>18</TopB>
			</SDBeamXS>
		</RCColumn>
		<RCColumn>
			<ModelID>26</ModelID>
			<IDName>C6</IDName>
			<Caption>C6</Caption>
			<Center>480,360</Center>
			<Height>144</Height>
			<Location>Below</Location>
			<SDBeamXS>
				<IDName>C18X18</IDName>
				<ShapeID>Rectangular</ShapeID>
				<Depth>18</Depth>
				<TopB>18</TopB>
			</SDBeamXS>
		</RCColumn>
	</SDRCColumns>
	<SDRebarStrips>
		<SDRebarStrip>
			<ModelID>31</ModelID>
			<IDName>CSA1</IDName>
			<LayerID>StripA</LayerID>
			<DesignType>ColStrip</DesignType>
			<CoverTop>1</CoverTop>
			<CoverBot>1</CoverBot>
			<RebarFy>60</RebarFy>
			<SDRebarStripSegment>
				<ModelID>1</ModelID>
				<Pt1 Dist="0" X="0" Y="45" WLeft="45" WRight="45" />
				<Pt2 Dist="480" X="480" Y="45" WLeft="45" WRight="45" />
				<AstPoint Dist="0" TopReq="1.6" BotReq="0.3" />
				<AstPoint Dist="60" TopReq="0.4" BotReq="0.9" />
				<AstPoint Dist="120" TopReq="0" BotReq="1.4" />
				<AstPoint Dist="180" TopReq="0.4" BotReq="0.9" />
				<AstPoint Dist="240" TopReq="1.9" BotReq="0.3" />
				<AstPoint Dist="300" TopReq="0.4" BotReq="0.9" />
				<AstPoint Dist="360" TopReq="0" BotReq="1.4" />
				<AstPoint Dist="420" TopReq="0.4" BotReq="0.9" />
				<AstPoint Dist="480" TopReq="1.6" BotReq="0.3" />
			</SDRebarStripSegment>
		</SDRebarStrip>
		<SDRebarStrip>
			<ModelID>32</ModelID>
			<IDName>MSA1</IDName>
			<LayerID>StripA</LayerID>
			<DesignType>MidStrip</DesignType>
			<CoverTop>1</CoverTop>
			<CoverBot>1</CoverBot>
			<RebarFy>60</RebarFy>
			<SDRebarStripSegment>
				<ModelID>1</ModelID>
				<Pt1 Dist="0" X="0" Y="180" WLeft="90" WRight="90" />
				<Pt2 Dist="480" X="480" Y="180" WLeft="90" WRight="90" />
				<AstPoint Dist="0" TopReq="0.96" BotReq="0.24" />
				<AstPoint Dist="60" TopReq="0.24" BotReq="0.72" />
				<AstPoint Dist="120" TopReq="0" BotReq="1.12" />
				<AstPoint Dist="180" TopReq="0.24" BotReq="0.72" />
				<AstPoint Dist="240" TopReq="1.14" BotReq="0.24" />
				<AstPoint Dist="300" TopReq="0.24" BotReq="0.72" />
				<AstPoint Dist="360" TopReq="0" BotReq="1.12" />
				<AstPoint Dist="420" TopReq="0.24" BotReq="0.72" />
				<AstPoint Dist="480" TopReq="0.96" BotReq="0.24" />
			</SDRebarStripSegment>
		</SDRebarStrip>
		<SDRebarStrip>
			<ModelID>33</ModelID>
			<IDName>CSA2</IDName>
			<LayerID>StripA</LayerID>
			<DesignType>ColStrip</DesignType>
			<CoverTop>1</CoverTop>
			<CoverBot>1</CoverBot>
			<RebarFy>60</RebarFy>
			<SDRebarStripSegment>
				<ModelID>1</ModelID>
				<Pt1 Dist="0" X="0" Y="315" WLeft="45" WRight="45" />
				<Pt2 Dist="480" X="480" Y="315" WLeft="45" WRight="45" />
				<AstPoint Dist="0" TopReq="1.6" BotReq="0.3" />
				<AstPoint Dist="60" TopReq="0.4" BotReq="0.9" />
				<AstPoint Dist="120" TopReq="0" BotReq="1.4" />
				<AstPoint Dist="180" TopReq="0.4" BotReq="0.9" />
				<AstPoint Dist="240" TopReq="1.9" BotReq="0.3" />
				<AstPoint Dist="300" TopReq="0.4" BotReq="0.9" />
				<AstPoint Dist="360" TopReq="0" BotReq="1.4" />
				<AstPoint Dist="420" TopReq="0.4" BotReq="0.9" />
				<AstPoint Dist="480" TopReq="1.6" BotReq="0.3" />
			</SDRebarStripSegment>
		</SDRebarStrip>
		<SDRebarStrip>
			<ModelID>34</ModelID>
			<IDName>CSB1</IDName>
			<LayerID>StripB</LayerID>
			<DesignType>ColStrip</DesignType>
			<CoverTop>1</CoverTop>
			<CoverBot>1</CoverBot>
			<RebarFy>60</RebarFy>
			<SDRebarStripSegment>
				<ModelID>1</ModelID>
				<Pt1 Dist="0" X="60" Y="0" WLeft="60" WRight="60" />
				<Pt2 Dist="360" X="60" Y="360" WLeft="60" WRight="60" />
				<AstPoint Dist="0" TopReq="1.4" BotReq="0.3" />
				<AstPoint Dist="90" TopReq="0.3" BotReq="1.1" />
				<AstPoint Dist="180" TopReq="0" BotReq="1.5" />
				<AstPoint Dist="270" TopReq="0.3" BotReq="1.1" />
				<AstPoint Dist="360" TopReq="1.4" BotReq="0.3" />
			</SDRebarStripSegment>
		</SDRebarStrip>
		<SDRebarStrip>
			<ModelID>35</ModelID>
			<IDName>MSB1</IDName>
			<LayerID>StripB</LayerID>
			<DesignType>MidStrip</DesignType>
			<CoverTop>1</CoverTop>
			<CoverBot>1</CoverBot>
			<RebarFy>60</RebarFy>
			<SDRebarStripSegment>
				<ModelID>1</ModelID>
				<Pt1 Dist="0" X="240" Y="0" WLeft="120" WRight="120" />
				<Pt2 Dist="360" X="240" Y="360" WLeft="120" WRight="120" />
				<AstPoint Dist="0" TopReq="0.84" BotReq="0.24" />
				<AstPoint Dist="90" TopReq="0.18" BotReq="0.88" />
				<AstPoint Dist="180" TopReq="0" BotReq="1.2" />
				<AstPoint Dist="270" TopReq="0.18" BotReq="0.88" />
				<AstPoint Dist="360" TopReq="0.84" BotReq="0.24" />
			</SDRebarStripSegment>
		</SDRebarStrip>
		<SDRebarStrip>
			<ModelID>36</ModelID>
			<IDName>CSB2</IDName>
			<LayerID>StripB</LayerID>
			<DesignType>ColStrip</DesignType>
			<CoverTop>1</CoverTop>
			<CoverBot>1</CoverBot>
			<RebarFy>60</RebarFy>
			<SDRebarStripSegment>
				<ModelID>1</ModelID>
				<Pt1 Dist="0" X="420" Y="0" WLeft="60" WRight="60" />
				<Pt2 Dist="360" X="420" Y="360" WLeft="60" WRight="60" />
				<AstPoint Dist="0" TopReq="1.4" BotReq="0.3" />
				<AstPoint Dist="90" TopReq="0.3" BotReq="1.1" />
				<AstPoint Dist="180" TopReq="0" BotReq="1.5" />
				<AstPoint Dist="270" TopReq="0.3" BotReq="1.1" />
				<AstPoint Dist="360" TopReq="1.4" BotReq="0.3" />
			</SDRebarStripSegment>
		</SDRebarStrip>
	</SDRebarStrips>
	<SDTendons>
		<RCBeam>
			<ModelID>40</ModelID>
			<IDName>T1</IDName>
			<Caption>T1</Caption>
			<PropType>0.5in 7-wire</PropType>
			<Layer>TDN</Layer>
			<DatumOffset>0</DatumOffset>
			<JackingForce>132</JackingForce>
			<NStrands>4</NStrands>
			<StartType>Jack</StartType>
			<EndType>Anchor</EndType>
			<CLPlan>
				<Pt>120,0</Pt>
				<Pt>120,180</Pt>
				<Pt>120,360</Pt>
			</CLPlan>
			<Curve3D>
				<Pt>120,0,-4.5</Pt>
				<Pt>120,45,-2</Pt>
				<Pt>120,90,-6.75</Pt>
				<Pt>120,180,-7.5</Pt>
				<Pt>120,270,-6.75</Pt>
				<Pt>120,315,-2</Pt>
				<Pt>120,360,-4.5</Pt>
			</Curve3D>
		</RCBeam>
		<RCBeam>
			<ModelID>41</ModelID>
			<IDName>T2</IDName>
			<Caption>T2</Caption>
			<PropType>0.5in 7-wire</PropType>
			<Layer>TDN</Layer>
			<DatumOffset>0</DatumOffset>
			<JackingForce>132</JackingForce>
			<NStrands>4</NStrands>
			<StartType>Jack</StartType>
			<EndType>Anchor</EndType>
			<CLPlan>
				<Pt>360,0</Pt>
				<Pt>360,180</Pt>
				<Pt>360,360</Pt>
			</CLPlan>
			<Curve3D>
				<Pt>360,0,-4.5</Pt>
				<Pt>360,45,-2</Pt>
				<Pt>360,90,-6.75</Pt>
				<Pt>360,180,-7.5</Pt>
				<Pt>360,270,-6.75</Pt>
				<Pt>360,315,-2</Pt>
				<Pt>360,360,-4.5</Pt>
			</Curve3D>
		</RCBeam>
	</SDTendons>
</SAFEDetailingModel>
