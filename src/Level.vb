' Adapts three editor data objects to System.ComponentModel property browsing: ScreenDataProxy
' wraps one screen's ScreenData, GlobalOptionsProxy a ZeldaRom, and AreaOptionsProxy an AreaData.
' Each proxy holds a single reference that the caller must assign before a grid reads or writes
' any property, because every accessor dereferences it. Getters turn stored bytes into friendlier
' units, enums or text, and setters convert back and write straight into the wrapped object, so
' edits take effect at once with no separate commit step. ScreenDataProxy also raises VisualChange
' after setters whose values affect drawing, so a listener can redraw the screen.
Imports System.ComponentModel
Imports Infedit.Dalritia.Core.TypeConverters
Imports Infedit.Welvovex.Util

''' <summary>
''' Presents one screen's settings in Secret, Chest, Armos Secret, Cave, Water and Monsters
''' categories. Position properties are shown in 16-pixel units. Vertical ones also subtract four
''' units, so any stored value below 64 reads as row 0.
''' </summary>
Public Class ScreenDataProxy
    ''' <summary>
    ''' Raised after the position, secret, chest, armos and cave exit setters; the quest, cave
    ''' contents, water and enemy setters do not raise it.
    ''' </summary>
    Public Event VisualChange As EventHandler
    Private Sub OnVisualChange()
        RaiseEvent VisualChange(Me, EventArgs.Empty)
    End Sub

    Private _Data As ScreenData
    ''' <summary>
    ''' Hidden from the grid so only the converted properties appear. It must be non-Nothing before
    ''' any other property is used, or that accessor throws a NullReferenceException.
    ''' </summary>
    <Browsable(False)> _
    Public Property Data() As ScreenData
        Get
            Return _Data
        End Get
        Set(ByVal value As ScreenData)
            _Data = value
        End Set
    End Property
    ''' <summary>
    ''' Converts between the stored pixel byte and a 16-pixel column: setting 3 stores 48, and
    ''' reading 48 gives 3. The And 255 wraps, so 16 stores 0. A stored value that isn't a multiple
    ''' of 16 reads back rounded down, so 50 gives 3.
    ''' </summary>
    <Category("Secret")> _
    <DisplayName("Boulder Stairway X")> _
     <Description("Location of pushable boulder")> _
    Public Property BoulderX() As Integer
        Get
            Return Data.BoulderX \ 16
        End Get
        Set(ByVal value As Integer)
            Data.BoulderX = CByte((value * 16) And 255)
            OnVisualChange()
        End Set
    End Property
    ''' <summary>
    ''' Stores (value + 4) * 16 and reads stored \ 16 - 4, clamped at 0: setting 2 stores 96, which
    ''' reads back as 2. Values 0 to 11 round-trip. Setting 12 wraps to 0, which reads as 0.
    ''' </summary>
    <Category("Secret")> _
    <DisplayName("Boulder Stairway Y")> _
    <Description("Location of pushable boulder")> _
     Public Property BoulderY() As Integer
        Get
            Return Math.Max(0, (Data.BoulderY \ 16) - 4)
        End Get
        Set(ByVal value As Integer)
            Data.BoulderY = CByte(((value + 4) * 16) And 255)
            OnVisualChange()
        End Set
    End Property
    ''' <summary>
    ''' Same 16-pixel column conversion as BoulderX, applied to the grave position.
    ''' </summary>
    <DisplayName("Grave Stairway X")> _
     <Description("Location of pushable Grave")> _
    <Category("Secret")> _
    Public Property GraveX() As Integer
        Get
            Return Data.GraveX \ 16
        End Get
        Set(ByVal value As Integer)
            Data.GraveX = CByte((value * 16) And 255)
            OnVisualChange()
        End Set
    End Property
    ''' <summary>
    ''' Same offset-and-clamp row conversion as BoulderY, applied to the grave position.
    ''' </summary>
    <DisplayName("Grave Stairway Y")> _
    <Description("Location of pushable Grave")> _
    <Category("Secret")> _
    Public Property GraveY() As Integer
        Get
            Return Math.Max(0, (Data.GraveY \ 16) - 4)
        End Get
        Set(ByVal value As Integer)
            Data.GraveY = CByte(((value + 4) * 16) And 255)
            OnVisualChange()
        End Set
    End Property
    ''' <summary>
    ''' Passes the raw byte through ScreenData's secret type accessors. SecretTypeName reads and
    ''' writes the same value as an enum, so changing one changes what the other reads.
    ''' </summary>
    <DisplayName("Secret Type ID")> _
     <Category("Secret")> _
     <Description("98 = Push, 99 = Bomb, 100 = Shovel, 101 = Grave, 102 = Armos... more?")> _
    Public Property SecretType() As Byte
        Get
            Return Data.GetSecretType()
        End Get
        Set(ByVal value As Byte)
            Data.SetSecretType(value)
            OnVisualChange()
        End Set
    End Property
    ''' <summary>
    ''' Reads the secret type byte as a SecretTypeDescription and writes the enum's numeric value
    ''' masked to its low eight bits.
    ''' </summary>
    <Category("Secret")> _
    <Description("It's a secret")> _
    <DisplayName("Secret Type")> _
    Public Property SecretTypeName() As SecretTypeDescription
        Get
            Return Data.GetSecretType()
        End Get
        Set(ByVal value As SecretTypeDescription)
            Data.SetSecretType(CInt(value) And 255)
            OnVisualChange()
        End Set
    End Property
    ''' <summary>
    ''' Same 16-pixel conversion as BoulderX. The multiply widens the Byte to Integer, so setting 16
    ''' doesn't overflow; it gives 256, which masks to 0.
    ''' </summary>
    <DisplayName("Secret X")> _
     <Description("X location of secret")> _
     <Category("Secret")> _
    Public Property SecretX() As Byte
        Get
            Return Data.GetSecretX() \ 16
        End Get
        Set(ByVal value As Byte)
            Data.SetSecretX((value * 16) And 255)
            OnVisualChange()
        End Set
    End Property
    ''' <summary>
    ''' Same +4/-4 row conversion as BoulderY: setting 5 stores 144, which reads back as 144 \ 16 -
    ''' 4 = 5.
    ''' </summary>
    <Description("Y location of secret")> _
     <DisplayName("Secret Y")> _
     <Category("Secret")> _
    Public Property SecretY() As Byte
        Get
            Return Math.Max(0, Data.GetSecretY() \ 16 - 4)
        End Get
        Set(ByVal value As Byte)
            Data.SetSecretY(((value + 4) * 16) And 255)
            OnVisualChange()
        End Set
    End Property
    ''' <summary>
    ''' Maps the Boolean flag to Yup/Nope. Neither quest setter raises VisualChange, so listeners
    ''' are not told to redraw.
    ''' </summary>
    <DisplayName("Quest 1")> _
    <Description("Will the secret work in Quest 1?")> _
    <Category("Secret")> _
    Public Property Quest1Enabled() As YupNopeOptions
        Get
            If Data.GetQuest1Secret Then Return YupNopeOptions.Yup Else Return YupNopeOptions.Nope
        End Get
        Set(ByVal value As YupNopeOptions)
            Data.SetQuest1Secret(value = YupNopeOptions.Yup)
        End Set
    End Property
    <DisplayName("Quest 2")> _
    <Description("Will the secret work in Quest 2?")> _
    <Category("Secret")> _
    Public Property Quest2Enabled() As YupNopeOptions
        Get
            If Data.GetQuest2Secret Then Return YupNopeOptions.Yup Else Return YupNopeOptions.Nope
        End Get
        Set(ByVal value As YupNopeOptions)
            Data.SetQuest2Secret(value = YupNopeOptions.Yup)
        End Set
    End Property
    ''' <summary>
    ''' The item enum is masked to its low byte before it is stored; the getter hands the stored
    ''' value back as ItemNames unchanged.
    ''' </summary>
    <DisplayName("Chest Item")> _
    <Description("Item found in chest")> _
    <Category("Chest")> _
    <TypeConverter(GetType(EnumDescriptionTypeConverter))> _
    Public Property ChestItem() As ItemNames
        Get
            Return Data.ChestValue
        End Get
        Set(ByVal value As ItemNames)
            Data.ChestValue = value And 255
            OnVisualChange()
        End Set
    End Property
    ''' <summary>
    ''' Same 16-pixel column conversion as BoulderX, for the armos secret.
    ''' </summary>
    <DisplayName("Armos Secret X")> _
     <Description("X location of armos secret")> _
     <Category("Armos Secret")> _
    Public Property ArmosX() As Integer
        Get
            Return Data.ArmosX \ 16
        End Get
        Set(ByVal value As Integer)
            Data.ArmosX = CByte((value * 16) And 255)
            OnVisualChange()
        End Set
    End Property
    ''' <summary>
    ''' Same row conversion as BoulderY, though declared as Byte: setting 3 stores 112, which reads
    ''' back as 112 \ 16 - 4 = 3.
    ''' </summary>
    <DisplayName("Armos Secret Y")> _
    <Description("Y location of armos secret")> _
     <Category("Armos Secret")> _
    Public Property ArmosY() As Byte
        Get
            Return Math.Max(Data.ArmosY \ 16 - 4, 0)
        End Get
        Set(ByVal value As Byte)
            Data.ArmosY = ((value + 4) * 16) And 255
            OnVisualChange()
        End Set
    End Property
    ''' <summary>
    ''' Shares Data.ArmosItem with ArmosItemName. RefreshProperties.All makes the grid re-read every
    ''' property after an edit, so the enum view updates too.
    ''' </summary>
    <DisplayName("Armos Secret Item ID")> _
     <Description("Armos secret item (FE = stairs, FF = nothing)")> _
    <Category("Armos Secret")> _
    <RefreshProperties(RefreshProperties.All)> _
    Public Property ArmosItem() As Byte
        Get
            Return Data.ArmosItem
        End Get
        Set(ByVal value As Byte)
            Data.ArmosItem = value And 255
            OnVisualChange()
        End Set
    End Property

    ''' <summary>
    ''' The enum view of ArmosItem: it writes the numeric value's low byte, and both properties read
    ''' the same stored byte.
    ''' </summary>
    <DisplayName("Armos Secret Item")> _
     <Description("Armos secret item")> _
     <Category("Armos Secret")> _
    <TypeConverter(GetType(EnumDescriptionTypeConverter))> _
    Public Property ArmosItemName() As ArmosItemNames
        Get
            Return Data.ArmosItem
        End Get
        Set(ByVal value As ArmosItemNames)
            Data.ArmosItem = value And 255
            OnVisualChange()
        End Set
    End Property
    ''' <summary>
    ''' Raw byte passed through ScreenData's armos secret type accessors.
    ''' </summary>
    <Category("Armos Secret")> _
    <DisplayName("Armos Secret Type")> _
    <Description("98 = Push, 99 = Bomb, 100 = Shovel, 101 = Grave, 102 = Armos... more? (Same as normal secret types, but applies to armos secret location)")> _
    Public Property ArmosSecretType() As Byte
        Get
            Return Data.GetArmosSecretType()
        End Get
        Set(ByVal value As Byte)
            Data.SetArmosSecretType(value)
            OnVisualChange()
        End Set
    End Property
    ''' <summary>
    ''' The enum is passed on as its Integer value, and no VisualChange is raised.
    ''' </summary>
    <Category("Cave")> _
    <DisplayName("Cave Contents")> _
     <Description("What's inside the cave?")> _
     <TypeConverter(GetType(EnumDescConverter))> _
    Public Property CaveType() As CaveContents
        Get
            Return Data.GetCaveType
        End Get
        Set(ByVal value As CaveContents)
            Data.SetCaveType(CInt(value))
        End Set
    End Property
    <Category("Cave")> _
    <DisplayName("Exit X")> _
     <Description("Where will Link come out?")> _
     Public Property CaveExitX() As Integer
        Get
            ' Passed through unchanged, unlike the Y exit, which is offset by one.
            Return Data.GetCaveExitX()
        End Get
        Set(ByVal value As Integer)
            Data.SetCaveExitX(value)
            OnVisualChange()
        End Set
    End Property
    ''' <summary>
    ''' Shows the stored row plus one, so stored 0 to 7 appear as 1 to 8. Setting 0 or a negative
    ''' number stores 0, which then reads back as 1.
    ''' </summary>
    <Category("Cave")> _
    <DisplayName("Exit Y")> _
    <Description("Where will Link come out? (Values can be between 1 and 8.)")> _
    Public Property CaveExitY() As Integer
        Get
            Return Data.GetCaveExitY + 1
        End Get
        Set(ByVal value As Integer)
            Data.SetCaveExitY(Math.Max(0, value - 1))
            OnVisualChange()
        End Set
    End Property
    ''' <summary>
    ''' Boolean flag shown as Yup/Nope. Like WaveSfx below, its setter raises no VisualChange.
    ''' </summary>
    <Category("Water")> _
    <DisplayName("Zora")> _
    <Description("Sets whether a zora appears. Don't forget the water. Zoras like water.")> _
     <TypeConverter(GetType(EnumDescConverter))> _
    Public Property Zora() As YupNopeOptions
        Get
            If Data.GetZora() Then
                Return YupNopeOptions.Yup
            End If
            Return YupNopeOptions.Nope
        End Get
        Set(ByVal value As YupNopeOptions)
            Me.Data.SetZora(value = YupNopeOptions.Yup)
        End Set
    End Property
    <Category("Water")> _
    <DisplayName("Ocean SFX")> _
     <Description("Sets whether wave sounds play. Zoras like ocean sounds.")> _
     <TypeConverter(GetType(EnumDescConverter))> _
    Public Property WaveSfx() As YupNopeOptions
        Get
            If Data.GetWaveSfx Then
                Return YupNopeOptions.Yup
            End If
            Return YupNopeOptions.Nope
        End Get
        Set(ByVal value As YupNopeOptions)
            Me.Data.SetWaveSfx(value = YupNopeOptions.Yup)
        End Set
    End Property

    ''' <summary>
    ''' Raw enemy type byte, passed through with no conversion and no VisualChange.
    ''' </summary>
    <Category("Monsters")> _
    <DisplayName("Enemy Type")> _
    <Description("Which enemy type to use, or which enemy set to use if ""Use Enemy Set"" = Yup.")> _
    Public Property MonsterType() As Byte
        Get
            Return Data.GetEnemyType()
        End Get
        Set(ByVal value As Byte)
            Data.SetEnemyType(value)
        End Set
    End Property
    ''' <summary>
    ''' FromSides and MixedEnemies map their Boolean flags to Yup/Nope in the same way as the water
    ''' flags.
    ''' </summary>
    <Category("Monsters")> _
    <DisplayName("From Sides")> _
    <Description("Will enemies enter from the sides of the screen?")> _
     <TypeConverter(GetType(EnumDescConverter))> _
    Public Property FromSides() As YupNopeOptions
        Get
            If Me.Data.GetEnemiesFromSides Then
                Return YupNopeOptions.Yup
            Else
                Return YupNopeOptions.Nope
            End If
        End Get
        Set(ByVal value As YupNopeOptions)
            Me.Data.SetEnemiesFromSides(value = YupNopeOptions.Yup)
        End Set
    End Property
    <Category("Monsters")> _
     <DisplayName("Mixed Enemies")> _
            <Description("This option uses a mix of different enemy types instead of just one.")> _
     <TypeConverter(GetType(EnumDescConverter))> _
    Public Property MixedEnemies() As YupNopeOptions
        Get
            If Me.Data.GetMixedEnemies Then
                Return YupNopeOptions.Yup
            Else
                Return YupNopeOptions.Nope
            End If
        End Get
        Set(ByVal value As YupNopeOptions)
            Me.Data.SetMixedEnemies(value = YupNopeOptions.Yup)
        End Set
    End Property
    ''' <summary>
    ''' Casts between the stored quantity byte and EnemyCountOptions by numeric value, so the stored
    ''' byte is the enum's position: 0 shows as Count1 and 3 as Count6.
    ''' </summary>
    <Category("Monsters")> _
    <DisplayName("Enemy Quantity")> _
    <Description("Number of enemies in screen.")> _
    <TypeConverter(GetType(EnumDescConverter))> _
    Public Property EnemyQty() As EnemyCountOptions
        Get
            Return CType(Me.Data.GetEnemyQuantity(), EnemyCountOptions)
        End Get
        Set(ByVal value As EnemyCountOptions)
            Me.Data.SetEnemyQuantity(CType(value, Byte))
        End Set
    End Property
    ''' <summary>
    ''' The members take the default values 0 to 3. Each Description is the count shown to the user,
    ''' not the stored number. A stored value above 3 has no named member and still casts through
    ''' unchanged.
    ''' </summary>
    Public Enum EnemyCountOptions
        <Description("1")> Count1
        <Description("4")> Count4
        <Description("5")> Count5
        <Description("6")> Count6
    End Enum

End Class

''' <summary>
''' Edits ROM-wide placement of the overworld item and the armos item. Positions and screen IDs are
''' shown as text through FormatByte and parsed back with ParseByte. Rom must be assigned first.
''' </summary>
Public Class GlobalOptionsProxy

    Private _Rom As ZeldaRom
    <Browsable(False)> _
    Public Property Rom() As ZeldaRom
        Get
            Return _Rom
        End Get
        Set(ByVal value As ZeldaRom)
            _Rom = value
        End Set
    End Property
    ''' <summary>
    ''' The item type goes straight through to ZeldaRom's overworld item accessors.
    ''' </summary>
    <DisplayName("Item Type")> _
     <Category("Overworld Item")> _
    <Description("Number for the desired item type")> _
    Public Property OverworldItemType() As ItemType
        Get
            Return _Rom.GetOverworldItem()
        End Get
        Set(ByVal value As ItemType)
            _Rom.SetOverworldItem(value)
        End Set
    End Property
    ''' <summary>
    ''' X, Y and Location for both items share this FormatByte/ParseByte round trip, so what input
    ''' is accepted depends entirely on ParseByte.
    ''' </summary>
    <DisplayName("X")> _
    <Description("X position of item (multiple of $10)")> _
     <Category("Overworld Item")> _
    Public Property OverworldItemX() As String
        Get
            Return FormatByte(_Rom.GetOverworldItemX())
        End Get
        Set(ByVal value As String)
            _Rom.SetOverworldItemX(ParseByte(value))
        End Set
    End Property

    <Description("Y position of item (multiple of $10, top of screen is $40)")> _
     <DisplayName("Y")> _
     <Category("Overworld Item")> _
    Public Property OverworldItemY() As String
        Get
            Return FormatByte(_Rom.GetOverworldItemY())
        End Get
        Set(ByVal value As String)
            _Rom.SetOverworldItemY(ParseByte(value))
        End Set
    End Property
    <DisplayName("Location")> _
    <Description("Screen ID item will appear on")> _
     <Category("Overworld Item")> _
    Public Property OverworldItemLocation() As String
        Get
            Return FormatByte(_Rom.GetOverworldItemLocation)
        End Get
        Set(ByVal value As String)
            _Rom.SetOverworldItemLocation(ParseByte(value))
        End Set
    End Property
    ''' <summary>
    ''' Reads through the Rom property rather than the _Rom field; both refer to the same object.
    ''' </summary>
    <Description("Number for the desired item type")> _
     <DisplayName("Item Type")> _
     <Category("Armos Item")> _
    Public Property ArmosItemType() As ItemType
        Get
            Return Rom.GetArmosItem()
        End Get
        Set(ByVal value As ItemType)
            Rom.SetArmosItem(value)
        End Set
    End Property
    <DisplayName("X")> _
    <Description("X position of item (multiple of $10)")> _
    <Category("Armos Item")> _
    Public Property ArmosItemX() As String
        Get
            Return FormatByte(_Rom.GetArmosItemX())
        End Get
        Set(ByVal value As String)
            _Rom.SetArmosItemX(ParseByte(value))
        End Set
    End Property
    <DisplayName("Y")> _
    <Description("Y position of item (multiple of $10, top of screen is $40)")> _
     <Category("Armos Item")> _
    Public Property ArmosItemY() As String
        Get
            Return FormatByte(_Rom.GetArmosItemY())
        End Get
        Set(ByVal value As String)
            _Rom.SetArmosItemY(ParseByte(value))
        End Set
    End Property
    <DisplayName("Location")> _
     <Description("Screen ID item will appear on")> _
     <Category("Armos Item")> _
    Public Property ArmosItemLocation() As String
        Get
            Return FormatByte(_Rom.GetArmosItemLocation)
        End Get
        Set(ByVal value As String)
            _Rom.SetArmosItemLocation(ParseByte(value))
        End Set
    End Property

End Class
''' <summary>
''' Edits one area's respawn point, four warp caves and four enemy count options, each shown as byte
''' text. Area must be assigned first, and RespawnX also needs Area.Rom.
''' </summary>
Public Class AreaOptionsProxy

    Private _Area As AreaData
    <Browsable(False)> _
    Public Property Area() As AreaData
        Get
            Return _Area
        End Get
        Set(ByVal value As AreaData)
            _Area = value
        End Set
    End Property
    <DisplayName("Respawn Screen")> _
     <Description("Specifies where Link will appear if he dies or continues.")> _
     <Category("Respawn")> _
    Public Property RespawnScreen() As String
        Get
            Return FormatByte(_Area.GetRespawnLocation)
        End Get
        Set(ByVal value As String)
            _Area.SetRespawnLocation(ParseByte(value))
        End Set
    End Property
    <DisplayName("Respawn Y")> _
    <Description("Specifies where Link spawn on the screen. Low digit should be 5 or D.")> _
     <Category("Respawn")> _
    Public Property RespawnY() As String
        Get
            Return FormatByte(_Area.GetRespawnY)
        End Get
        Set(ByVal value As String)
            _Area.SetRespawnY(ParseByte(value))
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes through the area's ROM rather than the area itself, so a change applies to
    ''' every area, as the asterisk in the name signals.
    ''' </summary>
    <DisplayName("Respawn X*")> _
     <Description("Specifies where Link spawn on the screen. Low digit should be 0 or 8. (*This affects all areas.)")> _
     <Category("Respawn")> _
    Public Property RespawnX() As String
        Get
            Return FormatByte(_Area.Rom.GetSpawnXPosition())
        End Get
        Set(ByVal value As String)
            _Area.Rom.SetSpawnXPosition(ParseByte(value))
        End Set
    End Property
    ''' <summary>
    ''' The warp cave number shown is the index plus one, so Warp Cave 4 uses index 3.
    ''' </summary>
    <DisplayName("Warp Cave 4")> _
    <Description("Specifies one of the four caves that are connected by stairways.)")> _
     <Category("Warp Caves")> _
    Public Property WarpCave4() As String
        Get
            Return FormatByte(_Area.GetWarpCave(3))
        End Get
        Set(ByVal value As String)
            _Area.SetWarpCave(3, ParseByte(value))
        End Set
    End Property
    <DisplayName("Warp Cave 1")> _
     <Description("Specifies one of the four caves that are connected by stairways.)")> _
     <Category("Warp Caves")> _
    Public Property WarpCave1() As String
        Get
            Return FormatByte(_Area.GetWarpCave(0))
        End Get
        Set(ByVal value As String)
            _Area.SetWarpCave(0, ParseByte(value))
        End Set
    End Property
    <DisplayName("Warp Cave 2")> _
     <Description("Specifies one of the four caves that are connected by stairways.)")> _
     <Category("Warp Caves")> _
    Public Property WarpCave2() As String
        Get
            Return FormatByte(_Area.GetWarpCave(1))
        End Get
        Set(ByVal value As String)
            _Area.SetWarpCave(1, ParseByte(value))
        End Set
    End Property
    <DisplayName("Warp Cave 3")> _
     <Description("Specifies one of the four caves that are connected by stairways.)")> _
     <Category("Warp Caves")> _
    Public Property WarpCave3() As String
        Get
            Return FormatByte(_Area.GetWarpCave(2))
        End Get
        Set(ByVal value As String)
            _Area.SetWarpCave(2, ParseByte(value))
        End Set
    End Property
    ''' <summary>
    ''' Enemy Count N edits GetMonsterQty/SetMonsterQty at index N - 1, which runs from 0 to 3.
    ''' </summary>
    <DisplayName("Enemy Count 1")> _
     <Description("Modifies one of the four options for the number of enemies that will appear on the screen.")> _
     <Category("Enemies")> _
    Public Property EnemyCount1() As String
        Get
            Return FormatByte(_Area.GetMonsterQty(0))
        End Get
        Set(ByVal value As String)
            _Area.SetMonsterQty(0, ParseByte(value))
        End Set
    End Property
    <DisplayName("Enemy Count 2")> _
     <Description("Modifies one of the four options for the number of enemies that will appear on the screen.")> _
     <Category("Enemies")> _
    Public Property EnemyCount2() As String
        Get
            Return FormatByte(_Area.GetMonsterQty(1))
        End Get
        Set(ByVal value As String)
            _Area.SetMonsterQty(1, ParseByte(value))
        End Set
    End Property
    <DisplayName("Enemy Count 3")> _
     <Description("Modifies one of the four options for the number of enemies that will appear on the screen.")> _
     <Category("Enemies")> _
    Public Property EnemyCount3() As String
        Get
            Return FormatByte(_Area.GetMonsterQty(2))
        End Get
        Set(ByVal value As String)
            _Area.SetMonsterQty(2, ParseByte(value))
        End Set
    End Property
    <DisplayName("Enemy Count 4")> _
     <Description("Modifies one of the four options for the number of enemies that will appear on the screen.")> _
     <Category("Enemies")> _
    Public Property EnemyCount4() As String
        Get
            Return FormatByte(_Area.GetMonsterQty(3))
        End Get
        Set(ByVal value As String)
            _Area.SetMonsterQty(3, ParseByte(value))
        End Set
    End Property
End Class
