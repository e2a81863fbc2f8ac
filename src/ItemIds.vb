''' <summary>
''' Values run 0..&amp;H3F in declaration order, and each description starts with its value in hex,
''' so inserting, removing or reordering a member shifts every later value and puts the descriptions
''' out of step. Entries with no text after the dash are left unnamed.
''' </summary>
Public Enum ItemType
    ''' <summary>
    ''' As the first member with no initializer, Bombs is 0 and each later member is one more than
    ''' the one before it. No "As" clause is given, so the values are Integer, unlike the Byte-based
    ''' enums below. Because every description begins with two uppercase hex digits, an ordinal sort
    ''' of the description strings gives value order: "09 - Silver Arrow" sorts before "0A - Bow",
    ''' and "0F - 5 Rupees" sorts before "10 - Want".
    ''' </summary>
    <System.ComponentModel.Description("00 - Bombs")> Bombs
    <System.ComponentModel.Description("01 - Sword")> Sword
    <System.ComponentModel.Description("02 - White Sword")> WhiteSword
    <System.ComponentModel.Description("03 - Magic Sword")> MagicSword
    <System.ComponentModel.Description("04 - Bait")> Bait
    <System.ComponentModel.Description("05 - Recorder")> Recorder
    <System.ComponentModel.Description("06 - Candle")> BlueCandle
    ''' <summary>
    ''' The description here reads "Candle" while the member is BlueCandle. Code that shows
    ''' descriptions and code that uses member names will therefore present this value differently.
    ''' </summary>
    <System.ComponentModel.Description("07 - Red Candle")> RedCandle
    <System.ComponentModel.Description("08 - Arrow")> Arrow
    <System.ComponentModel.Description("09 - Silver Arrow")> SilverArrow
    <System.ComponentModel.Description("0A - Bow")> Bow
    <System.ComponentModel.Description("0B - Magic Key")> MagicKey
    <System.ComponentModel.Description("0C - Raft")> Raft
    <System.ComponentModel.Description("0D - Ladder")> Ladder
    ''' <summary>
    ''' This placeholder holds &amp;HE so that FiveRupees stays at &amp;HF. Deleting it would turn
    ''' FiveRupees into &amp;HE while its description still says "0F".
    ''' </summary>
    <System.ComponentModel.Description("0E -")> Unk0e
    <System.ComponentModel.Description("0F - 5 Rupees")> FiveRupees
    <System.ComponentModel.Description("10 - Want")> Wand
    <System.ComponentModel.Description("11 - Magic Book")> MagicBook
    <System.ComponentModel.Description("12 - Blue Ring")> BlueRing
    <System.ComponentModel.Description("13 - Red Ring")> RedRing
    <System.ComponentModel.Description("14 - Bracelet")> Bracelet
    <System.ComponentModel.Description("15 - Letter")> Letter
    <System.ComponentModel.Description("16 - Compass")> Compass
    <System.ComponentModel.Description("17 - Map")> Map
    ''' <summary>
    ''' Rupee (&amp;H18) and FiveRupees (&amp;HF) are separate values. Only the number distinguishes
    ''' the two rupee entries.
    ''' </summary>
    <System.ComponentModel.Description("18 - Rupee")> Rupee
    <System.ComponentModel.Description("19 - Key")> Key
    <System.ComponentModel.Description("1A - Container Heart")> ContainerHeart
    <System.ComponentModel.Description("1B - Triforce")> Triforce
    <System.ComponentModel.Description("1C - Large Shield")> LargeShield
    <System.ComponentModel.Description("1D - Boomrang")> Boomrang
    <System.ComponentModel.Description("1E - Magic Boomrang")> MagicBoomrang
    <System.ComponentModel.Description("1F - Blue Potion")> BluePotion
    <System.ComponentModel.Description("20 - Red Potion")> RedPotion
    <System.ComponentModel.Description("21 - Clock")> Clock
    <System.ComponentModel.Description("22 - Heart")> Heart
    <System.ComponentModel.Description("23 - Fairy")> Fairy
    ''' <summary>
    ''' Unk24 through Unk3e are 27 placeholders, &amp;H24 to &amp;H3E. Together they carry the count
    ''' up to NothingAtAll at &amp;H3F, so dropping any one of them moves NothingAtAll below
    ''' &amp;H3F.
    ''' </summary>
    <System.ComponentModel.Description("24 -")> Unk24
    <System.ComponentModel.Description("25 -")> Unk25
    <System.ComponentModel.Description("26 -")> Unk26
    <System.ComponentModel.Description("27 -")> Unk27
    <System.ComponentModel.Description("28 -")> Unk28
    <System.ComponentModel.Description("29 -")> Unk29
    <System.ComponentModel.Description("2A -")> Unk2a
    <System.ComponentModel.Description("2B -")> Unk2b
    <System.ComponentModel.Description("2C -")> Unk2c
    <System.ComponentModel.Description("2D -")> Unk2d
    <System.ComponentModel.Description("2E -")> Unk2e
    <System.ComponentModel.Description("2F -")> Unk2f
    <System.ComponentModel.Description("30 -")> Unk30
    <System.ComponentModel.Description("31 -")> Unk31
    <System.ComponentModel.Description("32 -")> Unk32
    <System.ComponentModel.Description("33 -")> Unk33
    <System.ComponentModel.Description("34 -")> Unk34
    <System.ComponentModel.Description("35 -")> Unk35
    <System.ComponentModel.Description("36 -")> Unk36
    <System.ComponentModel.Description("37 -")> Unk37
    <System.ComponentModel.Description("38 -")> Unk38
    <System.ComponentModel.Description("39 -")> Unk39
    <System.ComponentModel.Description("3A -")> Unk3a
    <System.ComponentModel.Description("3B -")> Unk3b
    <System.ComponentModel.Description("3C -")> Unk3c
    <System.ComponentModel.Description("3D -")> Unk3d
    <System.ComponentModel.Description("3E -")> Unk3e
    ''' <summary>
    ''' Named NothingAtAll because Nothing is a VB keyword.
    ''' </summary>
    <System.ComponentModel.Description("3F - Nothing")> NothingAtAll
End Enum
''' <summary>
''' Byte-sized values with explicit numbers and gaps: a byte such as &amp;H9, &amp;HE, &amp;H18,
''' &amp;H1B, &amp;H20 or &amp;H24..&amp;H28 still converts to this type but has no named member and
''' no description.
''' </summary>
Public Enum ItemNames As Byte
    ''' <summary>
    ''' Zero is the default for any field or array element of this type. A value that is never
    ''' assigned therefore reads as Empty rather than as an unnamed number.
    ''' </summary>
    <System.ComponentModel.Description("Empty")> Empty = 0
    <System.ComponentModel.Description("Wooden Sword")> Wooden_Sword = &H1
    <System.ComponentModel.Description("White Sword")> White_Sword = &H2
    <System.ComponentModel.Description("Master Sword")> Master_Sword = &H3
    <System.ComponentModel.Description("Shovel")> Shovel = &H4

    ''' <summary>
    ''' Conversion between this enum and ItemType goes purely by number. For example,
    ''' ItemType.Recorder (5) converts to Ocarina, and ItemType.Bombs (0) converts to Empty.
    ''' </summary>
    <System.ComponentModel.Description("Ocarina")> Ocarina = &H5
    <System.ComponentModel.Description("Hookshot")> Hookshot = &H6
    <System.ComponentModel.Description("Longshot")> Longshot = &H7
    ''' <summary>
    ''' Arrows_4 is &amp;H8, and the next member jumps to &amp;HA. Byte 9 converted to ItemNames
    ''' gives "9" from ToString, False from Enum.IsDefined, and no field to read a description from.
    ''' </summary>
    <System.ComponentModel.Description("Arrows (4)")> Arrows_4 = &H8

    ''' <summary>
    ''' Bow_and_Arrow shares the number &amp;HA with ItemType.Bow, so a cast between the two enums
    ''' maps one to the other.
    ''' </summary>
    <System.ComponentModel.Description("Bow and arrow")> Bow_and_Arrow = &HA
    <System.ComponentModel.Description("Hammer")> Hammer = &HB
    <System.ComponentModel.Description("Flippers")> Flippers = &HC
    <System.ComponentModel.Description("Lens of Truth")> Lens_of_Truth = &HD

    ''' <summary>
    ''' Rupies_50 is &amp;HF, the same number as ItemType.FiveRupees. A numeric cast therefore pairs
    ''' these two even though their descriptions name different amounts.
    ''' </summary>
    <System.ComponentModel.Description("50 Rupies")> Rupies_50 = &HF
    <System.ComponentModel.Description("Pegasus shoes")> Pegasus_Shoes = &H10
    <System.ComponentModel.Description("Lantern")> Lantern = &H11
    ''' <summary>
    ''' From here the values match several ItemType members number for number. For example,
    ''' Blue_Ring and ItemType.BlueRing are both &amp;H12, and Red_Ring and ItemType.RedRing are
    ''' both &amp;H13.
    ''' </summary>
    <System.ComponentModel.Description("Blue ring")> Blue_Ring = &H12

    <System.ComponentModel.Description("Red ring")> Red_Ring = &H13
    <System.ComponentModel.Description("Power bracelet")> Power_Bracelet = &H14
    <System.ComponentModel.Description("Outworld map")> Outworld_Map = &H15
    <System.ComponentModel.Description("Dungeon compass")> Dungeon_Compass = &H16

    <System.ComponentModel.Description("Dungeon map")> Dungeon_Map = &H17
    ''' <summary>
    ''' Key is &amp;H19, the same as ItemType.Key. The number &amp;H18 has no member here, so
    ''' ItemType.Rupee (&amp;H18) cast to this enum gives an unnamed value.
    ''' </summary>
    <System.ComponentModel.Description("Key")> Key = &H19
    <System.ComponentModel.Description("Heart Piece")> Heart_Piece = &H1A
    ''' <summary>
    ''' Big_Shield follows Heart_Piece (&amp;H1A) at &amp;H1C, leaving &amp;H1B unnamed.
    ''' ItemType.Triforce (&amp;H1B) therefore has no named counterpart in this enum.
    ''' </summary>
    <System.ComponentModel.Description("Big shield")> Big_Shield = &H1C

    <System.ComponentModel.Description("Boomerang")> Boomerang = &H1D
    <System.ComponentModel.Description("Magical boomerang")> Magical_Boomerang = &H1E
    <System.ComponentModel.Description("Empty bottle")> Empty_Bottle = &H1F
    ''' <summary>
    ''' Clock is &amp;H21, and &amp;H20 is skipped. ItemType.RedPotion (&amp;H20) cast to this enum
    ''' has no name, while ItemType.BluePotion (&amp;H1F) lands on Empty_Bottle.
    ''' </summary>
    <System.ComponentModel.Description("Clock")> Clock = &H21

    <System.ComponentModel.Description("Heart (1 heart)")> Heart_1_Heart = &H22
    <System.ComponentModel.Description("Fairy (3 hearts)")> Fairy_3_Hearts = &H23
    ''' <summary>
    ''' Bombs_4 is the highest value in this enum. Any ItemType value from &amp;H24 to &amp;H3F cast
    ''' here gives either an unnamed value or Bombs_4 (at &amp;H29).
    ''' </summary>
    <System.ComponentModel.Description("Bombs (4)")> Bombs_4 = &H29

End Enum

''' <summary>
''' Same values and names as ItemNames, plus Stairs and Nothing at the top of the byte range.
''' Changes to the shared entries must be made in both enums to keep them matching.
''' </summary>
Public Enum ArmosItemNames As Byte
    ''' <summary>
    ''' Every member of ItemNames appears here with the same number and name. Casting an ItemNames
    ''' value to ArmosItemNames keeps its member, and casting back does the same for all but Stairs
    ''' and Nothing.
    ''' </summary>
    <System.ComponentModel.Description("Empty")> Empty = 0
    <System.ComponentModel.Description("Wooden Sword")> Wooden_Sword = &H1
    <System.ComponentModel.Description("White Sword")> White_Sword = &H2
    <System.ComponentModel.Description("Master Sword")> Master_Sword = &H3
    <System.ComponentModel.Description("Shovel")> Shovel = &H4

    <System.ComponentModel.Description("Ocarina")> Ocarina = &H5
    <System.ComponentModel.Description("Hookshot")> Hookshot = &H6
    <System.ComponentModel.Description("Longshot")> Longshot = &H7
    <System.ComponentModel.Description("Arrows (4)")> Arrows_4 = &H8

    <System.ComponentModel.Description("Bow and arrow")> Bow_and_Arrow = &HA
    <System.ComponentModel.Description("Hammer")> Hammer = &HB
    <System.ComponentModel.Description("Flippers")> Flippers = &HC
    <System.ComponentModel.Description("Lens of Truth")> Lens_of_Truth = &HD

    ''' <summary>
    ''' The description spelling "Rupies" is repeated exactly as in ItemNames. Any change to this
    ''' text must be made in both enums for the two to keep matching.
    ''' </summary>
    <System.ComponentModel.Description("50 Rupies")> Rupies_50 = &HF
    <System.ComponentModel.Description("Pegasus shoes")> Pegasus_Shoes = &H10
    <System.ComponentModel.Description("Lantern")> Lantern = &H11
    <System.ComponentModel.Description("Blue ring")> Blue_Ring = &H12

    <System.ComponentModel.Description("Red ring")> Red_Ring = &H13
    <System.ComponentModel.Description("Power bracelet")> Power_Bracelet = &H14
    <System.ComponentModel.Description("Outworld map")> Outworld_Map = &H15
    <System.ComponentModel.Description("Dungeon compass")> Dungeon_Compass = &H16

    <System.ComponentModel.Description("Dungeon map")> Dungeon_Map = &H17
    <System.ComponentModel.Description("Key")> Key = &H19
    <System.ComponentModel.Description("Heart Piece")> Heart_Piece = &H1A
    <System.ComponentModel.Description("Big shield")> Big_Shield = &H1C

    <System.ComponentModel.Description("Boomerang")> Boomerang = &H1D
    <System.ComponentModel.Description("Magical boomerang")> Magical_Boomerang = &H1E
    <System.ComponentModel.Description("Empty bottle")> Empty_Bottle = &H1F
    <System.ComponentModel.Description("Clock")> Clock = &H21

    <System.ComponentModel.Description("Heart (1 heart)")> Heart_1_Heart = &H22
    <System.ComponentModel.Description("Fairy (3 hearts)")> Fairy_3_Hearts = &H23
    ''' <summary>
    ''' Between Bombs_4 (&amp;H29) and Stairs (&amp;HFE) no byte has a member. Values in that range
    ''' convert without error but have no name or description.
    ''' </summary>
    <System.ComponentModel.Description("Bombs (4)")> Bombs_4 = &H29

    ''' <summary>
    ''' Stairs (&amp;HFE) and Nothing (&amp;HFF) have no counterpart in ItemNames. Casting either
    ''' one to ItemNames gives an unnamed value, and casting either one to ItemType gives a number
    ''' outside that enum's 0..&amp;H3F members.
    ''' </summary>
    <System.ComponentModel.Description("Stairs")> Stairs = &HFE
    ''' <summary>
    ''' Brackets are needed because Nothing is a VB keyword; refer to it as ArmosItemNames.Nothing.
    ''' </summary>
    <System.ComponentModel.Description("Nothing")> [Nothing] = &HFF
End Enum
''' <summary>
''' Values run 0..&amp;H3F in declaration order, and each member's name ends in its value in hex, so
''' order must be kept. Many descriptions repeat, such as "(Glitched)" and "????", so a description
''' does not identify a single member.
''' </summary>
Public Enum CaveContents
    ''' <summary>
    ''' With no initializers and no "As" clause, cavetype00 is 0 and the values are Integer. Each
    ''' member's value is the hex in its name, for example cavetype1a = 26.
    ''' </summary>
    <System.ComponentModel.Description("Start Over")> cavetype00
    <System.ComponentModel.Description("Level 1")> cavetype01
    <System.ComponentModel.Description("Level 2")> cavetype02
    <System.ComponentModel.Description("Level 3")> cavetype03
    <System.ComponentModel.Description("Level 4")> cavetype04
    <System.ComponentModel.Description("Level 5")> cavetype05
    <System.ComponentModel.Description("Level 6")> cavetype06
    <System.ComponentModel.Description("Level 7")> cavetype07
    <System.ComponentModel.Description("Level 8")> cavetype08
    <System.ComponentModel.Description("Level 9")> cavetype09
    ''' <summary>
    ''' cavetype0a through cavetype0f are six members that share the description "(Glitched)".
    ''' Reading descriptions back into values cannot tell them apart.
    ''' </summary>
    <System.ComponentModel.Description("(Glitched)")> cavetype0a
    <System.ComponentModel.Description("(Glitched)")> cavetype0b
    <System.ComponentModel.Description("(Glitched)")> cavetype0c
    <System.ComponentModel.Description("(Glitched)")> cavetype0d
    <System.ComponentModel.Description("(Glitched)")> cavetype0e
    <System.ComponentModel.Description("(Glitched)")> cavetype0f
    <System.ComponentModel.Description("Sword: Wooden")> cavetype10
    ''' <summary>
    ''' This is the only description in this enum that names two items, joined by a slash.
    ''' </summary>
    <System.ComponentModel.Description("Red Potion / Container Heart")> cavetype11
    <System.ComponentModel.Description("Sword: White")> cavetype12
    <System.ComponentModel.Description("Sword: Magic")> cavetype13
    <System.ComponentModel.Description("Warp Cave")> cavetype14
    ''' <summary>
    ''' A doubled quote in a VB string is one literal quote, so this description shows with quote
    ''' marks.
    ''' </summary>
    <System.ComponentModel.Description("""Secret is in tree at the dead end.""")> cavetype15
    ''' <summary>
    ''' From cavetype16 to cavetype23, each member has its own description. This run of values is
    ''' the only one in which every description is distinct.
    ''' </summary>
    <System.ComponentModel.Description("Gambling Game")> cavetype16
    <System.ComponentModel.Description("Pay for door")> cavetype17
    <System.ComponentModel.Description("Item: Letter")> cavetype18
    <System.ComponentModel.Description("""Meet the old man at the grave yard""")> cavetype19
    <System.ComponentModel.Description("Potion Shop")> cavetype1a
    <System.ComponentModel.Description("Pay me and I'll talk #1")> cavetype1b
    <System.ComponentModel.Description("Pay me and I'll talk #2")> cavetype1c
    <System.ComponentModel.Description("Shop 1")> cavetype1d
    <System.ComponentModel.Description("Shop 2")> cavetype1e
    <System.ComponentModel.Description("Shop 3")> cavetype1f
    <System.ComponentModel.Description("Shop 4")> cavetype20
    ''' <summary>
    ''' The amounts in parentheses are only display text; this enum holds no money values.
    ''' </summary>
    <System.ComponentModel.Description("Secret Money A (Default: 30)")> cavetype21
    <System.ComponentModel.Description("Secret Money B (Default: 100)")> cavetype22
    <System.ComponentModel.Description("Secret Money C (Default: 10)")> cavetype23
    ''' <summary>
    ''' cavetype24 through cavetype2d are ten members with the identical "(Glitched)" description.
    ''' After them, cavetype2e breaks the run with its own text.
    ''' </summary>
    <System.ComponentModel.Description("(Glitched)")> cavetype24
    <System.ComponentModel.Description("(Glitched)")> cavetype25
    <System.ComponentModel.Description("(Glitched)")> cavetype26
    <System.ComponentModel.Description("(Glitched)")> cavetype27
    <System.ComponentModel.Description("(Glitched)")> cavetype28
    <System.ComponentModel.Description("(Glitched)")> cavetype29
    <System.ComponentModel.Description("(Glitched)")> cavetype2a
    <System.ComponentModel.Description("(Glitched)")> cavetype2b
    <System.ComponentModel.Description("(Glitched)")> cavetype2c
    <System.ComponentModel.Description("(Glitched)")> cavetype2d
    <System.ComponentModel.Description("Numbers Shop: Bomb bomb arrow")> cavetype2e
    <System.ComponentModel.Description("(Glitched)")> cavetype2f
    <System.ComponentModel.Description("(Glitched)")> cavetype30
    ''' <summary>
    ''' This description starts with "(Glitched)" and continues with no space. An exact equality
    ''' test against "(Glitched)" misses it, but a StartsWith test matches it.
    ''' </summary>
    <System.ComponentModel.Description("(Glitched)Split Link shop")> cavetype31
    <System.ComponentModel.Description("(Glitched)")> cavetype32
    <System.ComponentModel.Description("(Glitched)")> cavetype33
    <System.ComponentModel.Description("(Glitched)")> cavetype34
    <System.ComponentModel.Description("(Glitched)")> cavetype35
    <System.ComponentModel.Description("(Glitched)")> cavetype36
    <System.ComponentModel.Description("(Glitched)")> cavetype37
    ''' <summary>
    ''' cavetype38 through cavetype3b are four members sharing "????". This is a distinct
    ''' description from "(Glitched)", so the two groups can still be told apart by text.
    ''' </summary>
    <System.ComponentModel.Description("????")> cavetype38
    <System.ComponentModel.Description("????")> cavetype39
    <System.ComponentModel.Description("????")> cavetype3a
    <System.ComponentModel.Description("????")> cavetype3b
    <System.ComponentModel.Description("(Glitched)")> cavetype3c
    <System.ComponentModel.Description("(Glitched)")> cavetype3d
    <System.ComponentModel.Description("(Glitched)")> cavetype3e
    ''' <summary>
    ''' Only the quoted speech inside this description is in literal quote marks, after the "Ghost:"
    ''' prefix. This differs from cavetype15 and cavetype19, where the whole text is quoted. As the
    ''' last member, this one is &amp;H3F (63).
    ''' </summary>
    <System.ComponentModel.Description("Ghost: ""There are secrets where fairies don't live""")> cavetype3f
End Enum
