''' <summary>
''' Shared types for the map editor: a three-byte record of a tile value and its X and Y position,
''' enums for area kind and map zoom divisors, Armos edit modes, yes/no choices with display
''' descriptions, screen layout kinds, and secret type codes numbered 98 to 103.
''' </summary>
Public Structure SecretRevealTile
    Public Tile As Byte
    Public X As Byte
    Public Y As Byte
End Structure
Public Enum AreaType
    Overworld = 0
    Cave = 1
End Enum
Public Enum MapScale
    FullSize = 1
    Half = 2
    Quarter = 4
    Eighth = 8
    Sixteenth = 16
End Enum
Public Enum ArmosEditModes
    Normal
    RedRectForSecret102
    RedRectForArmosItemFF
End Enum
Public Enum YupNopeOptions
    <System.ComponentModel.Description("Yup")> Yup
    <System.ComponentModel.Description("Nope")> Nope
End Enum
Public Enum ScreenLayoutType
    TileArray
    TsaArray
End Enum
Public Enum SecretTypeDescription
    Push = 98
    Bomb = 99
    Shovel = 100
    Grave = 101
    Armos = 102
    Chest = 103
End Enum
