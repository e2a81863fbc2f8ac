' Exposes one cave's settings as typed properties for a property grid, converting between
' editor-friendly types and the raw values held by an AreaData and its Rom. Area and CaveIndex
' must both be assigned before any other property is used, because every getter and setter
' forwards to Area using CaveIndex. Goods, Display and Options properties call per-area methods on
' Area. Global properties call Area.Rom, keyed only by the cave index. Boolean flags appear as
' YupNopeOptions, item bytes as ItemType, and the cave text as a CaveStrings entry.
Imports System.ComponentModel

Friend Class CaveDataProxy

   ''' <summary>
   ''' Each member's value is half the stored string index shown at the start of its description.
   ''' CaveString converts with a one-bit shift, so str5 (5) stands for a stored 0x0A. The
   ''' descriptions supply the displayed text through the type converter applied on CaveString.
   ''' </summary>
   Public Enum CaveStrings
      <Description("00 - IT 'S DANGEROUS TO GO ALONE! TAKE THIS")>
      str0

      <Description("02 - MASTER USING IT AND YOU CAN HAVE THIS")>
      str1

      <Description("04 - TAKE ANY ROAD YOU WANT")>
      str2

      <Description("06 - SECRET IS IN THE TREE AT THE DEAD-END")>
      str3

      <Description("08 - LET'S PLAY MONEY MAKING GAME")>
      str4

      <Description("0A - PAY ME FOR THE DOOR REPAIR CHARGE")>
      str5

      <Description("0C - SHOW THIS TO THE OLD WOMAN")>
      str6

      <Description("0E - MEET THE OLD MAN AT THE GRAVE")>
      str7

      <Description("10 - BUY MEDICINE BEFORE YOU GO")>
      str8

      <Description("12 - PAY ME AND I'LL TALK")>
      str9

      <Description("14 - THIS AIN'T ENOUGH TO TALK")>
      stra

      <Description("16 - GO UP,UP, THE MOUNTAIN AHEAD")>
      strb

      <Description("18 - GO NORTH,WEST,SOUTH, WEST TO THE FOREST OF MAZE")>
      strc

      <Description("1A - BOY, YOU'RE RICH")>
      strd

      <Description("1C - BUY SOMETHIN' WILL YA")>
      stre

      <Description("1E - BOY, THIS IS REALLY EXPENSIVE!")>
      strf

      <Description("20 - TAKE ANY ONE YOU WANT")>
      str10

      <Description("22 - IT'S A SECRET TO EVERYBODY")>
      str11

      <Description("24 - GRUMBLE,GRUMBLE..")>
      str12

      <Description("26 - EASTMOST PENNINSULA IS THE SECRET")>
      str13

      <Description("28 - DODONGO DISLIKES SMOKE")>
      str14

      <Description("2A - DID YOU GET THE SWORD FROM THE OLD MAN ?")>
      str15

      <Description("2C - TOP OF THE WATERFALL")>
      str16

      <Description("2E - WALK INTO THE WATERFALL")>
      str17

      <Description("30 - SECRET POWER IS SAID TO BE IN THE ARROW")>
      str18

      <Description("32 - DIGDOGGER HATES CERTAIN KIND OF SOUND")>
      str19

      <Description("34 - I BET YOU'D LIKE TO HAVE MORE BOMBS")>
      str1a

      <Description("36 - IF YOU GO IN THE DIRECTION OF THE ARROW")>
      str1b

      <Description("38 - LEAVE YOUR LIFE OR MONEY")>
      str1c

      <Description("3A - THERE ARE SECRETS WHERE FAIRIES DON'T LIVE")>
      str1d

      <Description("3C - AIM AT THE EYES OF GOHMA")>
      str1e

      <Description("3E - SOUTH OF ARROW MARK HIDES A SECRET")>
      str1f
   End Enum

   ''' <summary>
   ''' Hidden from the property grid. The owning code sets it to choose which area's data all other
   ''' properties read and write.
   ''' </summary>
   <Browsable(False)>
   Public Property Area As AreaData
   ''' <summary>
   ''' Hidden from the grid. It is the cave passed to every Area and Rom call, so changing it
   ''' retargets all properties without building a new proxy.
   ''' </summary>
   <Browsable(False)>
   Public Property CaveIndex As Integer
   <Category("Goods"), Description("Sets an item type. Use $3F for nothing."), DisplayName("Item 1"), TypeConverter(GetType(Welvovex.Util.EnumDescConverter))>
   Public Property Item1() As ItemType
      Get
         ' The stored byte is cast directly to ItemType, so a byte with no matching member still
         ' comes back, as an unnamed numeric value.
         Return CType(Area.GetCaveItem1(CaveIndex), ItemType)
      End Get
      Set(ByVal value As ItemType)
         ' CByte throws if the ItemType value is above 255, and in that case nothing is written.
         Area.SetCaveItem1(CaveIndex, CByte(value))
      End Set
   End Property

   <Category("Goods"),
    Description("Sets an item type. Use $3F for nothing."),
    DisplayName("Item 2"),
    TypeConverter(GetType(Welvovex.Util.EnumDescConverter))>
   Public Property Item2() As ItemType
      Get
         ' Uses the same byte-to-ItemType mapping as Item1, but for the second goods slot.
         Return CType(Area.GetCaveItem2(CaveIndex), ItemType)
      End Get
      Set(ByVal value As ItemType)
         Area.SetCaveItem2(CaveIndex, CByte(value))
      End Set
   End Property

   <Category("Goods"),
    Description("Sets an item type. Use $3F for nothing."),
    DisplayName("Item 3"),
    TypeConverter(GetType(Welvovex.Util.EnumDescConverter))>
   Public Property Item3() As ItemType
      Get
         ' Uses the same mapping again, for the third slot.
         Return CType(Area.GetCaveItem3(CaveIndex), ItemType)
      End Get
      Set(ByVal value As ItemType)
         Area.SetCaveItem3(CaveIndex, CByte(value))
      End Set
   End Property

   <Category("Goods"),
    Description("Sets an item price."),
    DisplayName("Item 1 Price")>
   Public Property Price1() As Byte
      Get
         ' Prices pass through as raw bytes with no conversion, so the grid itself limits entry to
         ' 0 through 255.
         Return Area.GetCavePrice1(CaveIndex)
      End Get
      Set(ByVal value As Byte)
         Area.SetCavePrice1(CaveIndex, value)
      End Set
   End Property

   <Category("Goods"),
     Description("Sets an item price."),
     DisplayName("Item 2 Price")>
   Public Property Price2() As Byte
      Get
         Return Area.GetCavePrice2(CaveIndex)
      End Get
      Set(ByVal value As Byte)
         Area.SetCavePrice2(CaveIndex, value)
      End Set
   End Property

   <Category("Goods"),
    Description("Sets an item price."),
    DisplayName("Item 3 Price")>
   Public Property Price3() As Byte
      Get
         Return Area.GetCavePrice3(CaveIndex)
      End Get
      Set(ByVal value As Byte)
         Area.SetCavePrice3(CaveIndex, value)
      End Set
   End Property

   <Category("Display"),
    Description("Will the items be visible? (The player can still interact with invisible items.)"),
    DisplayName("Show Items")>
   Public Property ShowItems As YupNopeOptions
      Get
         ' True from Area maps to Yup and false to Nope. The setter writes true only for Yup, so
         ' the flag and the enum round-trip exactly.
         Return If(Area.GetCaveItemsVisible(CaveIndex), YupNopeOptions.Yup, YupNopeOptions.Nope)
      End Get
      Set(ByVal value As YupNopeOptions)
         Area.SetCaveItemsVisible(CaveIndex, value = YupNopeOptions.Yup)
      End Set
   End Property

   <Category("Display"),
    Description("Will the prices be visible?"),
    DisplayName("Show Prices")>
   Public Property ShowPrices As YupNopeOptions
      Get
         Return If(Area.GetCavePricesVisible(CaveIndex), YupNopeOptions.Yup, YupNopeOptions.Nope)
      End Get
      Set(ByVal value As YupNopeOptions)
         Area.SetCavePricesVisible(CaveIndex, value = YupNopeOptions.Yup)
      End Set
   End Property

   <Category("Options"),
    Description("Will this cave act as a ""Pay me and I'll talk"" cave? (This overrides Gives Money.)"),
    DisplayName("Pay to talk")>
   Public Property PayMeToTalk As YupNopeOptions
      Get
         ' Stored separately from GivesMoney, and both flags can be set at once.
         Return If(Area.GetCavePayMeToTalk(CaveIndex), YupNopeOptions.Yup, YupNopeOptions.Nope)
      End Get
      Set(ByVal value As YupNopeOptions)
         Area.SetCavePayMeToTalk(CaveIndex, value = YupNopeOptions.Yup)
      End Set
   End Property

   <Category("Options"),
    Description("This should be set for the gambling game and secret money."),
    DisplayName("Gives Money")>
   Public Property GivesMoney As YupNopeOptions
      Get
         Return If(Area.GetCaveMoneyFlag(CaveIndex), YupNopeOptions.Yup, YupNopeOptions.Nope)
      End Get
      Set(ByVal value As YupNopeOptions)
         Area.SetCaveMoneyFlag(CaveIndex, value = YupNopeOptions.Yup)
      End Set
   End Property

   <Category("Display"),
    Description("Will prices be shown with a minus sign?"),
    DisplayName("Negative Prices")>
   Public Property NegativePrices As YupNopeOptions
      Get
         Return If(Area.GetCaveNegativePrices(CaveIndex), YupNopeOptions.Yup, YupNopeOptions.Nope)
      End Get
      Set(ByVal value As YupNopeOptions)
         Area.SetCaveNegativePrices(CaveIndex, value = YupNopeOptions.Yup)
      End Set
   End Property

   <Category("Options"),
    Description("This option should be set for special swords that require the player has enough hearts."),
    DisplayName("Special Sword")>
   Public Property SpecialSword As YupNopeOptions
      Get
         ' Follows the same Yup/Nope mapping as the other per-area flags.
         Return If(Area.GetCaveSpecialSword(CaveIndex), YupNopeOptions.Yup, YupNopeOptions.Nope)
      End Get
      Set(ByVal value As YupNopeOptions)
         Area.SetCaveSpecialSword(CaveIndex, value = YupNopeOptions.Yup)
      End Set
   End Property

   <Category("Global"),
    Description("Person inside the cave. 58 = Old man, 59 = Old Lady, 5A = Merchan, 5B = Moblin. This option applies to all areas."),
    DisplayName("Cave Dweller")>
   Public Property CaveDweller As String
      Get
         ' The byte becomes text through FormatByte and is read back through ParseByte, so any
         ' text the grid accepts must also parse. If ParseByte fails, the setter throws before
         ' SetCaveDweller is called, leaving the Rom unchanged.
         Return FormatByte(Area.Rom.GetCaveDweller(CaveIndex))
      End Get
      Set(value As String)
         Area.Rom.SetCaveDweller(CaveIndex, ParseByte(value))
      End Set
   End Property

   <Category("Global"),
    Description("Can player get items?"),
    DisplayName("Can get items")>
   Public Property CanGetItems As YupNopeOptions
      Get
         ' Goes through Area.Rom instead of Area, so the value depends only on CaveIndex and not
         ' on which area the proxy points at.
         Return If(Area.Rom.GetCaveCanGetItem(CaveIndex), YupNopeOptions.Yup, YupNopeOptions.Nope)
      End Get
      Set(value As YupNopeOptions)
         Area.Rom.SetCaveCanGetItem(CaveIndex, value = YupNopeOptions.Yup)
      End Set
   End Property

   <Category("Global"),
    Description("What does it do??????? Should be set on shops, potion shops, and pay-to-talks."),
    DisplayName("Mystery flag")>
   Public Property WhiteMystery As Boolean
      Get
         ' Unlike its sibling flags, this is a plain Boolean, so the grid shows True/False instead
         ' of Yup/Nope.
         Return Area.Rom.GetCaveMysteryFlag(CaveIndex)
      End Get
      Set(value As Boolean)
         Area.Rom.SetCaveMysteryFlag(CaveIndex, value)
      End Set
   End Property

   <Category("Global"),
    Description("Text displayed in the cave. This option applies to all areas."),
    DisplayName("String"),
    TypeConverter(GetType(Welvovex.Util.EnumDescConverter))>
   Public Property CaveString As CaveStrings
      Get
         ' The shift drops the low bit of the stored index. A stored 0x22 gives 0x11, which is
         ' str11. An odd stored 0x23 would also read as str11.
         Return CType(Area.Rom.GetCaveStringIndex(CaveIndex) >> 1, CaveStrings)
      End Get
      Set(value As CaveStrings)
         ' The shift doubles the member value back into a stored index. For example, strc (12)
         ' becomes 24, or 0x18. The largest member, str1f (31), becomes 62, so CByte cannot
         ' overflow for any defined member.
         Area.Rom.SetCaveStringIndex(CaveIndex, CByte(CInt(value) << 1))
      End Set
   End Property

End Class
