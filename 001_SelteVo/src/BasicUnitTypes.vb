' Unit kinds for length and for mass or force, starting from None.
Option Strict OFF
Option Explicit ON

Public Enum BasicUnitTypes
    None

    'length
    Millimeter
    Centimeter
    Meter

    Inch
    Foot

    'mass and force
    Pound
    Kip
    Ton
    Newton
    KiloNewton
    Kilogram

    MTon

End Enum
