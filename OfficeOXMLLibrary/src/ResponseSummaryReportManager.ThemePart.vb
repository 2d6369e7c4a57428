Imports System.IO
Imports System.IO.Path
Imports System.IO.Directory
Imports System.IO.File
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Wordprocessing
Imports DocumentFormat.OpenXml.Drawing
Imports A = DocumentFormat.OpenXml.Drawing
Imports DW = DocumentFormat.OpenXml.Drawing.Wordprocessing
Imports PIC = DocumentFormat.OpenXml.Drawing.Pictures
Imports DocumentFormat.OpenXml.Validation
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports CloudVotePathsLocator
Imports System.Windows.Controls

Partial Public Class ResponseSummaryReportManager
    Implements INotifyPropertyChanged

#Region "Theme XML"
    ' Generates content of themePart1.
    Private Sub GenerateThemePart1Content(ByVal themePart1 As ThemePart)
        ' Builds the whole theme tree in memory and attaches it to the part only at the end.
        ' Element order throughout follows the DrawingML schema, which is stricter than Append,
        ' since Append accepts children in any order.
        Dim theme1 As A.Theme = New A.Theme With {
           .Name = "Office Theme"}
        ' Declaring the "a" prefix on the root lets every descendant serialise as a:element
        ' without repeating the namespace declaration.
        theme1.AddNamespaceDeclaration("a", "http://schemas.openxmlformats.org/drawingml/2006/main")

        ' Container for the three schemes. It stays detached until the colour, font and format
        ' schemes are each complete, then receives all three just before the theme root is
        ' assembled.
        Dim themeElements1 As A.ThemeElements = New A.ThemeElements()

        ' The Name attribute only labels the colour scheme. The twelve slot elements it must hold
        ' are built one by one below and attached together once all of them exist.
        Dim colorScheme1 As A.ColorScheme = New A.ColorScheme() With {
           .Name = "Office"}

        ' Each colour slot wraps exactly one colour choice as its child. Here that child is a
        ' system colour; the later slots use an RGB hex value instead.
        Dim dark1Color1 As A.Dark1Color = New A.Dark1Color()

        ' System colours follow the viewer's window settings. LastColor records the value last
        ' computed for them: black for window text, white for the window.
        Dim systemColor1 As A.SystemColor = New A.SystemColor() With {
           .Val = A.SystemColorValues.WindowText,
           .LastColor = "000000"}

        ' Attaching the colour is what fills the slot. A slot left without a child would serialise
        ' empty and break the schema rule that each slot holds one colour.
        dark1Color1.Append(systemColor1)

        ' Light 1 takes the window background setting, so it follows the same viewer settings as
        ' dark 1.
        Dim light1Color1 As A.Light1Color = New A.Light1Color()

        ' Val picks which system setting is read when rendering. LastColor is only the cached
        ' result, so editing LastColor alone does not change what a viewer that resolves system
        ' colours shows.
        Dim systemColor2 As A.SystemColor = New A.SystemColor() With {
           .Val = A.SystemColorValues.Window,
           .LastColor = "FFFFFF"}

        ' Light 1 is complete after this append. Nothing touches it again until the ordered
        ' appends into the colour scheme.
        light1Color1.Append(systemColor2)

        ' Dark 2 and light 2 form the second dark and light pair. Unlike the first pair, they are
        ' fixed values.
        Dim dark2Color1 As A.Dark2Color = New A.Dark2Color()

        ' Dark 2, light 2, the six accents and the two hyperlink colours are fixed RGB hex values,
        ' not system colours, so they do not follow the viewer's settings.
        Dim rgbColorModelHex1 As A.RgbColorModelHex = New A.RgbColorModelHex() With {
           .Val = "1F497D"}

        ' The value is six hex digits, two each for the red, green and blue channels, with no
        ' leading hash sign.
        dark2Color1.Append(rgbColorModelHex1)

        Dim light2Color1 As A.Light2Color = New A.Light2Color()

        Dim rgbColorModelHex2 As A.RgbColorModelHex = New A.RgbColorModelHex() With {
           .Val = "EEECE1"}

        light2Color1.Append(rgbColorModelHex2)

        ' The six accent slots are what scheme references such as accent1 to accent6 resolve to.
        ' Each is built the same way, a slot wrapping one RGB hex value, so changing an accent
        ' means editing only its Val string.
        Dim accent1Color1 As A.Accent1Color = New A.Accent1Color()

        Dim rgbColorModelHex3 As A.RgbColorModelHex = New A.RgbColorModelHex() With {
           .Val = "4F81BD"}

        ' Appending the colour fills the accent slot but does not place the slot in the scheme.
        ' That happens only in the ordered block further down.
        accent1Color1.Append(rgbColorModelHex3)

        Dim accent2Color1 As A.Accent2Color = New A.Accent2Color()

        Dim rgbColorModelHex4 As A.RgbColorModelHex = New A.RgbColorModelHex() With {
           .Val = "C0504D"}

        accent2Color1.Append(rgbColorModelHex4)

        Dim accent3Color1 As A.Accent3Color = New A.Accent3Color()

        Dim rgbColorModelHex5 As A.RgbColorModelHex = New A.RgbColorModelHex() With {
           .Val = "9BBB59"}

        accent3Color1.Append(rgbColorModelHex5)

        Dim accent4Color1 As A.Accent4Color = New A.Accent4Color()

        Dim rgbColorModelHex6 As A.RgbColorModelHex = New A.RgbColorModelHex() With {
           .Val = "8064A2"}

        accent4Color1.Append(rgbColorModelHex6)

        Dim accent5Color1 As A.Accent5Color = New A.Accent5Color()

        Dim rgbColorModelHex7 As A.RgbColorModelHex = New A.RgbColorModelHex() With {
           .Val = "4BACC6"}

        accent5Color1.Append(rgbColorModelHex7)

        Dim accent6Color1 As A.Accent6Color = New A.Accent6Color()

        Dim rgbColorModelHex8 As A.RgbColorModelHex = New A.RgbColorModelHex() With {
           .Val = "F79646"}

        accent6Color1.Append(rgbColorModelHex8)

        ' The hlink slot is the colour for hyperlinks not yet followed. The folHlink slot built
        ' next is for followed ones.
        Dim hyperlink1 As A.Hyperlink = New A.Hyperlink()

        Dim rgbColorModelHex9 As A.RgbColorModelHex = New A.RgbColorModelHex() With {
           .Val = "0000FF"}

        hyperlink1.Append(rgbColorModelHex9)

        Dim followedHyperlinkColor1 As A.FollowedHyperlinkColor = New A.FollowedHyperlinkColor()

        Dim rgbColorModelHex10 As A.RgbColorModelHex = New A.RgbColorModelHex() With {
           .Val = "800080"}

        followedHyperlinkColor1.Append(rgbColorModelHex10)

        ' The schema fixes this child order: dk1, lt1, dk2, lt2, accent1 to accent6, hlink,
        ' folHlink. All twelve are required. Reordering these appends produces a theme that fails
        ' validation.
        colorScheme1.Append(dark1Color1)
        ' Light 1 must come second, straight after dark 1. Because each Append adds at the end,
        ' the order of these calls alone fixes the serialised order.
        colorScheme1.Append(light1Color1)
        colorScheme1.Append(dark2Color1)
        colorScheme1.Append(light2Color1)
        ' Swapping two accent lines here moves elements out of schema order rather than exchanging
        ' the colours. To exchange accent colours, edit their Val strings instead.
        colorScheme1.Append(accent1Color1)
        colorScheme1.Append(accent2Color1)
        colorScheme1.Append(accent3Color1)
        colorScheme1.Append(accent4Color1)
        colorScheme1.Append(accent5Color1)
        colorScheme1.Append(accent6Color1)
        ' The two hyperlink slots close the list, after all six accents.
        colorScheme1.Append(hyperlink1)
        colorScheme1.Append(followedHyperlinkColor1)

        ' The font scheme holds two collections. In DrawingML the major collection serves headings
        ' and the minor collection serves body text.
        Dim fontScheme1 As A.FontScheme = New A.FontScheme() With {
           .Name = "Office"}

        ' Major collection: Latin text uses Cambria, and each supplemental entry overrides the
        ' face for one script.
        Dim majorFont1 As A.MajorFont = New A.MajorFont()
        Dim latinFont1 As A.LatinFont = New A.LatinFont() With {
           .Typeface = "Cambria"}
        ' The east Asian and complex script elements are required members of a font collection in
        ' the schema, which is why they are created here alongside the Latin font.
        Dim eastAsianFont1 As A.EastAsianFont = New A.EastAsianFont() With {
           .Typeface = ""}
        Dim complexScriptFont1 As A.ComplexScriptFont = New A.ComplexScriptFont() With {
           .Typeface = ""}
        ' Each supplemental entry maps an ISO 15924 script code to a typeface for that script. The
        ' major and minor lists cover the same thirty scripts but pick different faces for some of
        ' them.
        Dim supplementalFont1 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Jpan",
           .Typeface = "ＭＳ ゴシック"}
        ' Hang, Hans and Hant use the same faces in both collections. Of the thirty scripts, only
        ' Jpan, Arab, Hebr, Thai, Khmr and Viet differ between the major and minor lists.
        Dim supplementalFont2 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Hang",
           .Typeface = "맑은 고딕"}
        Dim supplementalFont3 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Hans",
           .Typeface = "宋体"}
        Dim supplementalFont4 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Hant",
           .Typeface = "新細明體"}
        Dim supplementalFont5 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Arab",
           .Typeface = "Times New Roman"}
        ' In the major list Hebr shares Times New Roman with Arab and Viet. The minor list
        ' switches all three to Arial.
        Dim supplementalFont6 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Hebr",
           .Typeface = "Times New Roman"}
        ' Thai is Angsana New here but Cordia New in the minor list.
        Dim supplementalFont7 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Thai",
           .Typeface = "Angsana New"}
        Dim supplementalFont8 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Ethi",
           .Typeface = "Nyala"}
        Dim supplementalFont9 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Beng",
           .Typeface = "Vrinda"}
        Dim supplementalFont10 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Gujr",
           .Typeface = "Shruti"}
        ' Khmr uses MoolBoran here and DaunPenh in the minor list.
        Dim supplementalFont11 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Khmr",
           .Typeface = "MoolBoran"}
        Dim supplementalFont12 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Knda",
           .Typeface = "Tunga"}
        Dim supplementalFont13 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Guru",
           .Typeface = "Raavi"}
        Dim supplementalFont14 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Cans",
           .Typeface = "Euphemia"}
        Dim supplementalFont15 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Cher",
           .Typeface = "Plantagenet Cherokee"}
        Dim supplementalFont16 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Yiii",
           .Typeface = "Microsoft Yi Baiti"}
        Dim supplementalFont17 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Tibt",
           .Typeface = "Microsoft Himalaya"}
        Dim supplementalFont18 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Thaa",
           .Typeface = "MV Boli"}
        ' Deva and every script after it repeat unchanged in the minor list, except Viet.
        Dim supplementalFont19 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Deva",
           .Typeface = "Mangal"}
        Dim supplementalFont20 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Telu",
           .Typeface = "Gautami"}
        Dim supplementalFont21 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Taml",
           .Typeface = "Latha"}
        Dim supplementalFont22 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Syrc",
           .Typeface = "Estrangelo Edessa"}
        Dim supplementalFont23 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Orya",
           .Typeface = "Kalinga"}
        Dim supplementalFont24 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Mlym",
           .Typeface = "Kartika"}
        Dim supplementalFont25 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Laoo",
           .Typeface = "DokChampa"}
        Dim supplementalFont26 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Sinh",
           .Typeface = "Iskoola Pota"}
        Dim supplementalFont27 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Mong",
           .Typeface = "Mongolian Baiti"}
        Dim supplementalFont28 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Viet",
           .Typeface = "Times New Roman"}
        Dim supplementalFont29 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Uigh",
           .Typeface = "Microsoft Uighur"}
        ' Geor is the thirtieth and last entry. The scripts are appended below in the same order
        ' they are declared.
        Dim supplementalFont30 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Geor",
           .Typeface = "Sylfaen"}

        ' Latin, east Asian and complex script fonts must come first, in that order, ahead of
        ' every supplemental script entry.
        majorFont1.Append(latinFont1)
        majorFont1.Append(eastAsianFont1)
        majorFont1.Append(complexScriptFont1)
        ' Supplemental entries are appended in declaration order, 1 to 30. A new script must be
        ' both declared and appended, because a declared font that is never appended is not in the
        ' tree and so is not written out.
        majorFont1.Append(supplementalFont1)
        majorFont1.Append(supplementalFont2)
        majorFont1.Append(supplementalFont3)
        majorFont1.Append(supplementalFont4)
        majorFont1.Append(supplementalFont5)
        majorFont1.Append(supplementalFont6)
        majorFont1.Append(supplementalFont7)
        majorFont1.Append(supplementalFont8)
        majorFont1.Append(supplementalFont9)
        majorFont1.Append(supplementalFont10)
        majorFont1.Append(supplementalFont11)
        majorFont1.Append(supplementalFont12)
        majorFont1.Append(supplementalFont13)
        majorFont1.Append(supplementalFont14)
        majorFont1.Append(supplementalFont15)
        majorFont1.Append(supplementalFont16)
        majorFont1.Append(supplementalFont17)
        majorFont1.Append(supplementalFont18)
        majorFont1.Append(supplementalFont19)
        majorFont1.Append(supplementalFont20)
        majorFont1.Append(supplementalFont21)
        majorFont1.Append(supplementalFont22)
        majorFont1.Append(supplementalFont23)
        majorFont1.Append(supplementalFont24)
        majorFont1.Append(supplementalFont25)
        majorFont1.Append(supplementalFont26)
        majorFont1.Append(supplementalFont27)
        majorFont1.Append(supplementalFont28)
        majorFont1.Append(supplementalFont29)
        majorFont1.Append(supplementalFont30)

        ' The minor collection mirrors the major one script for script, with Calibri as its Latin
        ' face.
        Dim minorFont1 As A.MinorFont = New A.MinorFont()
        Dim latinFont2 As A.LatinFont = New A.LatinFont() With {
           .Typeface = "Calibri"}
        Dim eastAsianFont2 As A.EastAsianFont = New A.EastAsianFont() With {
           .Typeface = ""}
        Dim complexScriptFont2 As A.ComplexScriptFont = New A.ComplexScriptFont() With {
           .Typeface = ""}
        ' Jpan is one of the six scripts whose face here differs from the major list.
        Dim supplementalFont31 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Jpan",
           .Typeface = "ＭＳ 明朝"}
        Dim supplementalFont32 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Hang",
           .Typeface = "맑은 고딕"}
        Dim supplementalFont33 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Hans",
           .Typeface = "宋体"}
        Dim supplementalFont34 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Hant",
           .Typeface = "新細明體"}
        ' Arab switches from the major list's Times New Roman to Arial here, as do Hebr and Viet.
        Dim supplementalFont35 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Arab",
           .Typeface = "Arial"}
        Dim supplementalFont36 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Hebr",
           .Typeface = "Arial"}
        Dim supplementalFont37 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Thai",
           .Typeface = "Cordia New"}
        Dim supplementalFont38 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Ethi",
           .Typeface = "Nyala"}
        Dim supplementalFont39 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Beng",
           .Typeface = "Vrinda"}
        Dim supplementalFont40 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Gujr",
           .Typeface = "Shruti"}
        ' Khmr is DaunPenh here, against MoolBoran in the major list.
        Dim supplementalFont41 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Khmr",
           .Typeface = "DaunPenh"}
        Dim supplementalFont42 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Knda",
           .Typeface = "Tunga"}
        Dim supplementalFont43 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Guru",
           .Typeface = "Raavi"}
        Dim supplementalFont44 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Cans",
           .Typeface = "Euphemia"}
        Dim supplementalFont45 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Cher",
           .Typeface = "Plantagenet Cherokee"}
        Dim supplementalFont46 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Yiii",
           .Typeface = "Microsoft Yi Baiti"}
        Dim supplementalFont47 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Tibt",
           .Typeface = "Microsoft Himalaya"}
        Dim supplementalFont48 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Thaa",
           .Typeface = "MV Boli"}
        Dim supplementalFont49 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Deva",
           .Typeface = "Mangal"}
        Dim supplementalFont50 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Telu",
           .Typeface = "Gautami"}
        Dim supplementalFont51 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Taml",
           .Typeface = "Latha"}
        Dim supplementalFont52 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Syrc",
           .Typeface = "Estrangelo Edessa"}
        Dim supplementalFont53 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Orya",
           .Typeface = "Kalinga"}
        Dim supplementalFont54 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Mlym",
           .Typeface = "Kartika"}
        Dim supplementalFont55 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Laoo",
           .Typeface = "DokChampa"}
        Dim supplementalFont56 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Sinh",
           .Typeface = "Iskoola Pota"}
        Dim supplementalFont57 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Mong",
           .Typeface = "Mongolian Baiti"}
        Dim supplementalFont58 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Viet",
           .Typeface = "Arial"}
        Dim supplementalFont59 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Uigh",
           .Typeface = "Microsoft Uighur"}
        Dim supplementalFont60 As A.SupplementalFont = New A.SupplementalFont() With {
           .Script = "Geor",
           .Typeface = "Sylfaen"}

        ' Minor appends follow the same order as the major block: Latin, east Asian and complex
        ' script first, then supplemental 31 to 60. Both collections therefore serialise their
        ' scripts in the same sequence.
        minorFont1.Append(latinFont2)
        minorFont1.Append(eastAsianFont2)
        minorFont1.Append(complexScriptFont2)
        minorFont1.Append(supplementalFont31)
        minorFont1.Append(supplementalFont32)
        minorFont1.Append(supplementalFont33)
        minorFont1.Append(supplementalFont34)
        minorFont1.Append(supplementalFont35)
        minorFont1.Append(supplementalFont36)
        minorFont1.Append(supplementalFont37)
        minorFont1.Append(supplementalFont38)
        minorFont1.Append(supplementalFont39)
        minorFont1.Append(supplementalFont40)
        minorFont1.Append(supplementalFont41)
        minorFont1.Append(supplementalFont42)
        minorFont1.Append(supplementalFont43)
        minorFont1.Append(supplementalFont44)
        minorFont1.Append(supplementalFont45)
        minorFont1.Append(supplementalFont46)
        minorFont1.Append(supplementalFont47)
        minorFont1.Append(supplementalFont48)
        minorFont1.Append(supplementalFont49)
        minorFont1.Append(supplementalFont50)
        minorFont1.Append(supplementalFont51)
        minorFont1.Append(supplementalFont52)
        minorFont1.Append(supplementalFont53)
        minorFont1.Append(supplementalFont54)
        minorFont1.Append(supplementalFont55)
        minorFont1.Append(supplementalFont56)
        minorFont1.Append(supplementalFont57)
        minorFont1.Append(supplementalFont58)
        minorFont1.Append(supplementalFont59)
        minorFont1.Append(supplementalFont60)

        ' Major fonts must precede minor fonts in the font scheme.
        fontScheme1.Append(majorFont1)
        ' Minor comes second, after major.
        fontScheme1.Append(minorFont1)

        ' The format scheme gathers four lists of ready-made styles. Each list is built completely
        ' before the block near the end attaches all four.
        Dim formatScheme1 As A.FormatScheme = New A.FormatScheme() With {
           .Name = "Office"}

        ' The first fill is a flat placeholder colour. The second and third are lighter and darker
        ' vertical gradients of it.
        Dim fillStyleList1 As A.FillStyleList = New A.FillStyleList()

        ' Fill style 1 is a plain solid fill of the placeholder colour with no transforms, so it
        ' shows the referenced colour unchanged.
        Dim solidFill1 As A.SolidFill = New A.SolidFill()
        ' PhColor is a placeholder replaced by the colour supplied where the style is referenced.
        ' These styles therefore carry shading rules but no fixed colour.
        Dim schemeColor1 As A.SchemeColor = New A.SchemeColor() With {
           .Val = A.SchemeColorValues.PhColor}

        solidFill1.Append(schemeColor1)

        ' RotateWithShape True turns the gradient along with the shape when the shape is rotated,
        ' keeping the gradient's direction fixed relative to the shape.
        Dim gradientFill1 As A.GradientFill = New A.GradientFill() With {
           .RotateWithShape = True}

        ' This stop list holds three stops, at 0%, 35% and 100%.
        Dim gradientStopList1 As A.GradientStopList = New A.GradientStopList()

        ' Gradient stop positions run from 0 to 100000, which is 0% to 100% along the gradient.
        ' Stops are appended in ascending position.
        Dim gradientStop1 As A.GradientStop = New A.GradientStop() With {
           .Position = 0}

        ' Each stop gets its own SchemeColor instance, because an element can sit under only one
        ' parent in the tree. The placeholder colour therefore cannot be shared between stops.
        Dim schemeColor2 As A.SchemeColor = New A.SchemeColor() With {
           .Val = A.SchemeColorValues.PhColor}
        ' Percentages are in thousandths, so Tint 50000 is 50% and SaturationModulation 300000 is
        ' 300%. Colour transforms apply in child order, so the tint is applied before saturation
        ' is boosted.
        Dim tint1 As A.Tint = New A.Tint() With {
           .Val = 50000}
        ' Tint 50% keeps half of the placeholder colour and mixes the rest toward white. The
        ' saturation boost then triples the saturation of that lighter colour.
        Dim saturationModulation1 As A.SaturationModulation = New A.SaturationModulation() With {
           .Val = 300000}

        schemeColor2.Append(tint1)
        schemeColor2.Append(saturationModulation1)

        gradientStop1.Append(schemeColor2)

        ' Stop 2 at 35000 is 35% along the gradient. Its tint drops to 37%, so it keeps less of
        ' the input colour than stop 1, with the same 300% saturation boost.
        Dim gradientStop2 As A.GradientStop = New A.GradientStop() With {
           .Position = 35000}

        Dim schemeColor3 As A.SchemeColor = New A.SchemeColor() With {
           .Val = A.SchemeColorValues.PhColor}
        Dim tint2 As A.Tint = New A.Tint() With {
           .Val = 37000}
        Dim saturationModulation2 As A.SaturationModulation = New A.SaturationModulation() With {
           .Val = 300000}

        schemeColor3.Append(tint2)
        schemeColor3.Append(saturationModulation2)

        gradientStop2.Append(schemeColor3)

        ' The final stop at 100000 is the end of the gradient. Tint 15% keeps the smallest share
        ' of the input colour of the three stops, and saturation 350% is the strongest boost.
        Dim gradientStop3 As A.GradientStop = New A.GradientStop() With {
           .Position = 100000}

        Dim schemeColor4 As A.SchemeColor = New A.SchemeColor() With {
           .Val = A.SchemeColorValues.PhColor}
        Dim tint3 As A.Tint = New A.Tint() With {
           .Val = 15000}
        Dim saturationModulation3 As A.SaturationModulation = New A.SaturationModulation() With {
           .Val = 350000}

        schemeColor4.Append(tint3)
        schemeColor4.Append(saturationModulation3)

        gradientStop3.Append(schemeColor4)

        ' Appending stop 3 before stop 2 would list positions out of ascending order, even though
        ' each stop still carries its own Position value.
        gradientStopList1.Append(gradientStop1)
        gradientStopList1.Append(gradientStop2)
        gradientStopList1.Append(gradientStop3)
        ' Angle is in 60000ths of a degree, so 16200000 is 270°. Scaled = True lets the angle
        ' stretch with the shape's aspect ratio. The second gradient uses the same angle with
        ' scaling off.
        Dim linearGradientFill1 As A.LinearGradientFill = New A.LinearGradientFill() With {
           .Angle = 16200000,
           .Scaled = True}

        ' Within a gradient fill, the stop list must precede the linear or path shade element.
        gradientFill1.Append(gradientStopList1)
        gradientFill1.Append(linearGradientFill1)

        ' Fill style 3 uses shades instead of tints, and shade mixes toward black. Shade 51% at
        ' the start keeps 51% of the colour and is the darkest stop, while 93% and 94% near the
        ' end stay close to the input.
        Dim gradientFill2 As A.GradientFill = New A.GradientFill() With {
           .RotateWithShape = True}

        Dim gradientStopList2 As A.GradientStopList = New A.GradientStopList()

        Dim gradientStop4 As A.GradientStop = New A.GradientStop() With {
           .Position = 0}

        Dim schemeColor5 As A.SchemeColor = New A.SchemeColor() With {
           .Val = A.SchemeColorValues.PhColor}
        Dim shade1 As A.Shade = New A.Shade() With {
           .Val = 51000}
        Dim saturationModulation4 As A.SaturationModulation = New A.SaturationModulation() With {
           .Val = 130000}

        schemeColor5.Append(shade1)
        schemeColor5.Append(saturationModulation4)

        gradientStop4.Append(schemeColor5)

        ' Stop 5 at 80000 is 80% along. The main darkening transition spans the first 80%, and the
        ' last fifth changes only from shade 93% to 94% and saturation 130% to 135%.
        Dim gradientStop5 As A.GradientStop = New A.GradientStop() With {
           .Position = 80000}

        Dim schemeColor6 As A.SchemeColor = New A.SchemeColor() With {
           .Val = A.SchemeColorValues.PhColor}
        Dim shade2 As A.Shade = New A.Shade() With {
           .Val = 93000}
        Dim saturationModulation5 As A.SaturationModulation = New A.SaturationModulation() With {
           .Val = 130000}

        schemeColor6.Append(shade2)
        schemeColor6.Append(saturationModulation5)

        gradientStop5.Append(schemeColor6)

        Dim gradientStop6 As A.GradientStop = New A.GradientStop() With {
           .Position = 100000}

        Dim schemeColor7 As A.SchemeColor = New A.SchemeColor() With {
           .Val = A.SchemeColorValues.PhColor}
        Dim shade3 As A.Shade = New A.Shade() With {
           .Val = 94000}
        Dim saturationModulation6 As A.SaturationModulation = New A.SaturationModulation() With {
           .Val = 135000}

        schemeColor7.Append(shade3)
        schemeColor7.Append(saturationModulation6)

        gradientStop6.Append(schemeColor7)

        gradientStopList2.Append(gradientStop4)
        gradientStopList2.Append(gradientStop5)
        gradientStopList2.Append(gradientStop6)
        Dim linearGradientFill2 As A.LinearGradientFill = New A.LinearGradientFill() With {
           .Angle = 16200000,
           .Scaled = False}

        gradientFill2.Append(gradientStopList2)
        gradientFill2.Append(linearGradientFill2)

        ' A fill reference with index 1 resolves to the solid fill, index 2 to gradientFill1 and
        ' index 3 to gradientFill2.
        fillStyleList1.Append(solidFill1)
        fillStyleList1.Append(gradientFill1)
        fillStyleList1.Append(gradientFill2)

        ' Three solid lines of increasing width. Only the thinnest one shades its colour, to a 95%
        ' shade.
        Dim lineStyleList1 As A.LineStyleList = New A.LineStyleList()

        ' Line widths are in EMUs, 12700 per point. 9525 is 0.75 pt, 25400 is 2 pt and 38100 is 3
        ' pt, giving thin, medium and thick theme lines.
        Dim outline1 As A.Outline = New A.Outline() With {
           .Width = 9525,
           .CapType = A.LineCapValues.Flat,
           .CompoundLineType = A.CompoundLineValues.Single,
           .Alignment = A.PenAlignmentValues.Center}

        ' The thin line's fill applies shade 95% and then saturation 105%. The line is therefore
        ' slightly darker and slightly more saturated than the placeholder colour.
        Dim solidFill2 As A.SolidFill = New A.SolidFill()
        Dim schemeColor8 As A.SchemeColor = New A.SchemeColor() With {
           .Val = A.SchemeColorValues.PhColor}
        Dim shade4 As A.Shade = New A.Shade() With {
           .Val = 95000}
        Dim saturationModulation7 As A.SaturationModulation = New A.SaturationModulation() With {
           .Val = 105000}

        schemeColor8.Append(shade4)
        schemeColor8.Append(saturationModulation7)

        solidFill2.Append(schemeColor8)
        ' PresetDash Solid draws an unbroken line. All three outlines use it.
        Dim presetDash1 As A.PresetDash = New A.PresetDash() With {
           .Val = A.PresetLineDashValues.Solid}

        ' In an outline, the fill group must come before the dash setting, as appended here.
        outline1.Append(solidFill2)
        outline1.Append(presetDash1)

        ' Medium line, 25400 EMU, with the same cap, compound and alignment settings as the thin
        ' line. Center alignment puts half the width on each side of the path, so 12700 EMU (1 pt)
        ' lies each side.
        Dim outline2 As A.Outline = New A.Outline() With {
           .Width = 25400,
           .CapType = A.LineCapValues.Flat,
           .CompoundLineType = A.CompoundLineValues.Single,
           .Alignment = A.PenAlignmentValues.Center}

        ' The medium and thick lines use the placeholder colour with no transforms, unlike the
        ' thin line.
        Dim solidFill3 As A.SolidFill = New A.SolidFill()
        Dim schemeColor9 As A.SchemeColor = New A.SchemeColor() With {
           .Val = A.SchemeColorValues.PhColor}

        solidFill3.Append(schemeColor9)
        Dim presetDash2 As A.PresetDash = New A.PresetDash() With {
           .Val = A.PresetLineDashValues.Solid}

        outline2.Append(solidFill3)
        outline2.Append(presetDash2)

        ' Thick line, 38100 EMU. With Center alignment, 19050 EMU (1.5 pt) lies on each side of
        ' the path.
        Dim outline3 As A.Outline = New A.Outline() With {
           .Width = 38100,
           .CapType = A.LineCapValues.Flat,
           .CompoundLineType = A.CompoundLineValues.Single,
           .Alignment = A.PenAlignmentValues.Center}

        Dim solidFill4 As A.SolidFill = New A.SolidFill()
        Dim schemeColor10 As A.SchemeColor = New A.SchemeColor() With {
           .Val = A.SchemeColorValues.PhColor}

        solidFill4.Append(schemeColor10)
        Dim presetDash3 As A.PresetDash = New A.PresetDash() With {
           .Val = A.PresetLineDashValues.Solid}

        outline3.Append(solidFill4)
        outline3.Append(presetDash3)

        ' Line styles take positions 1, 2 and 3 from thin to thick, so a line reference of 1
        ' yields the 0.75 pt line.
        lineStyleList1.Append(outline1)
        lineStyleList1.Append(outline2)
        lineStyleList1.Append(outline3)

        ' Three drop shadows. The third also adds a top bevel under a three-point light rig.
        Dim effectStyleList1 As A.EffectStyleList = New A.EffectStyleList()

        ' Each effect style wraps an effect list. Style 1 holds only one outer shadow.
        Dim effectStyle1 As A.EffectStyle = New A.EffectStyle()

        Dim effectList1 As A.EffectList = New A.EffectList()

        ' BlurRadius and Distance are in EMUs: 40000 is about 3.15 pt and 20000 about 1.57 pt.
        ' Direction 5400000 is 90°, which casts the shadow straight down.
        Dim outerShadow1 As A.OuterShadow = New A.OuterShadow() With {
           .BlurRadius = 40000L,
           .Distance = 20000L,
           .Direction = 5400000,
           .RotateWithShape = False}

        ' The shadow colour is fixed rather than the placeholder, so shadows keep the same colour
        ' whatever scheme colour the shape uses.
        Dim rgbColorModelHex11 As A.RgbColorModelHex = New A.RgbColorModelHex() With {
           .Val = "000000"}
        ' Alpha 38000 makes the black shadow 38% opaque. The second and third styles use 35%.
        Dim alpha1 As A.Alpha = New A.Alpha() With {
           .Val = 38000}

        ' The alpha transform goes inside the colour element, not the shadow, because it modifies
        ' that colour.
        rgbColorModelHex11.Append(alpha1)

        outerShadow1.Append(rgbColorModelHex11)

        effectList1.Append(outerShadow1)

        effectStyle1.Append(effectList1)

        ' Style 2 differs from style 1 only in Distance, 23000 instead of 20000 EMU (about 1.81
        ' pt), and in opacity. Blur and direction are the same.
        Dim effectStyle2 As A.EffectStyle = New A.EffectStyle()

        Dim effectList2 As A.EffectList = New A.EffectList()

        Dim outerShadow2 As A.OuterShadow = New A.OuterShadow() With {
           .BlurRadius = 40000L,
           .Distance = 23000L,
           .Direction = 5400000,
           .RotateWithShape = False}

        Dim rgbColorModelHex12 As A.RgbColorModelHex = New A.RgbColorModelHex() With {
           .Val = "000000"}
        Dim alpha2 As A.Alpha = New A.Alpha() With {
           .Val = 35000}

        rgbColorModelHex12.Append(alpha2)

        outerShadow2.Append(rgbColorModelHex12)

        effectList2.Append(outerShadow2)

        effectStyle2.Append(effectList2)

        ' Style 3 repeats style 2's shadow exactly and adds the 3-D settings built below.
        Dim effectStyle3 As A.EffectStyle = New A.EffectStyle()

        Dim effectList3 As A.EffectList = New A.EffectList()

        Dim outerShadow3 As A.OuterShadow = New A.OuterShadow() With {
           .BlurRadius = 40000L,
           .Distance = 23000L,
           .Direction = 5400000,
           .RotateWithShape = False}

        Dim rgbColorModelHex13 As A.RgbColorModelHex = New A.RgbColorModelHex() With {
           .Val = "000000"}
        Dim alpha3 As A.Alpha = New A.Alpha() With {
           .Val = 35000}

        rgbColorModelHex13.Append(alpha3)

        outerShadow3.Append(rgbColorModelHex13)

        effectList3.Append(outerShadow3)

        ' Only the third effect style adds 3-D scene and shape settings. Inside an effect style
        ' they must follow the effect list, in the order appended below.
        Dim scene3DType1 As A.Scene3DType = New A.Scene3DType()

        ' An orthographic front camera with zero rotation views the shape head-on. Only the bevel
        ' and lighting give it depth.
        Dim camera1 As A.Camera = New A.Camera() With {
           .Preset = A.PresetCameraValues.OrthographicFront}
        Dim rotation1 As A.Rotation = New A.Rotation() With {
           .Latitude = 0,
           .Longitude = 0,
           .Revolution = 0}

        ' The rotation is a child of the camera, so it adjusts only the camera and not the light
        ' rig.
        camera1.Append(rotation1)

        ' The light rig is a preset three-light arrangement. Direction Top places it above the
        ' shape.
        Dim lightRig1 As A.LightRig = New A.LightRig() With {
           .Rig = A.LightRigValues.ThreePoints,
           .Direction = A.LightRigDirectionValues.Top}
        ' Revolution is also in 60000ths of a degree, so 1200000 turns the light rig 20° about the
        ' viewing axis.
        Dim rotation2 As A.Rotation = New A.Rotation() With {
           .Latitude = 0,
           .Longitude = 0,
           .Revolution = 1200000}

        ' This second Rotation instance belongs to the light rig. A separate object is needed
        ' because rotation1 already sits under the camera.
        lightRig1.Append(rotation2)

        ' Inside the scene element the camera must come before the light rig, as appended here.
        scene3DType1.Append(camera1)
        scene3DType1.Append(lightRig1)

        ' The 3-D shape settings hold only a top bevel. No bottom bevel, extrusion or contour is
        ' given.
        Dim shape3DType1 As A.Shape3DType = New A.Shape3DType()
        ' Bevel width 63500 EMU is 5 pt and height 25400 EMU is 2 pt.
        Dim bevelTop1 As A.BevelTop = New A.BevelTop() With {
           .Width = 63500L,
           .Height = 25400L}

        shape3DType1.Append(bevelTop1)

        effectStyle3.Append(effectList3)
        effectStyle3.Append(scene3DType1)
        effectStyle3.Append(shape3DType1)

        ' Effect styles occupy positions 1, 2 and 3, so only a reference to position 3 brings in
        ' the bevel and the 3-D scene.
        effectStyleList1.Append(effectStyle1)
        effectStyleList1.Append(effectStyle2)
        effectStyleList1.Append(effectStyle3)

        ' Background fill styles are referenced by index starting at 1001 rather than 1, but the
        ' same three-entry minimum and positional lookup apply.
        Dim backgroundFillStyleList1 As A.BackgroundFillStyleList = New A.BackgroundFillStyleList()

        ' Background style 1001 is a flat placeholder fill, the background counterpart of fill
        ' style 1.
        Dim solidFill5 As A.SolidFill = New A.SolidFill()
        Dim schemeColor11 As A.SchemeColor = New A.SchemeColor() With {
           .Val = A.SchemeColorValues.PhColor}

        solidFill5.Append(schemeColor11)

        ' Background style 1002 is a circular path gradient built from three stops, at 0%, 40% and
        ' 100%.
        Dim gradientFill3 As A.GradientFill = New A.GradientFill() With {
           .RotateWithShape = True}

        Dim gradientStopList3 As A.GradientStopList = New A.GradientStopList()

        ' Stop 7 tints to 40% and then boosts saturation to 350%.
        Dim gradientStop7 As A.GradientStop = New A.GradientStop() With {
           .Position = 0}

        Dim schemeColor12 As A.SchemeColor = New A.SchemeColor() With {
           .Val = A.SchemeColorValues.PhColor}
        Dim tint4 As A.Tint = New A.Tint() With {
           .Val = 40000}
        Dim saturationModulation8 As A.SaturationModulation = New A.SaturationModulation() With {
           .Val = 350000}

        schemeColor12.Append(tint4)
        schemeColor12.Append(saturationModulation8)

        gradientStop7.Append(schemeColor12)

        ' Stop 8 applies three transforms in child order: a tint to 45%, then a 99% shade that
        ' darkens by only 1%, then saturation 350%.
        Dim gradientStop8 As A.GradientStop = New A.GradientStop() With {
           .Position = 40000}

        Dim schemeColor13 As A.SchemeColor = New A.SchemeColor() With {
           .Val = A.SchemeColorValues.PhColor}
        Dim tint5 As A.Tint = New A.Tint() With {
           .Val = 45000}
        Dim shade5 As A.Shade = New A.Shade() With {
           .Val = 99000}
        Dim saturationModulation9 As A.SaturationModulation = New A.SaturationModulation() With {
           .Val = 350000}

        schemeColor13.Append(tint5)
        schemeColor13.Append(shade5)
        schemeColor13.Append(saturationModulation9)

        gradientStop8.Append(schemeColor13)

        ' The end stop applies shade 20%, keeping just a fifth of the colour and mixing the rest
        ' toward black, then saturation 255%.
        Dim gradientStop9 As A.GradientStop = New A.GradientStop() With {
           .Position = 100000}

        Dim schemeColor14 As A.SchemeColor = New A.SchemeColor() With {
           .Val = A.SchemeColorValues.PhColor}
        Dim shade6 As A.Shade = New A.Shade() With {
           .Val = 20000}
        Dim saturationModulation10 As A.SaturationModulation = New A.SaturationModulation() With {
           .Val = 255000}

        schemeColor14.Append(shade6)
        schemeColor14.Append(saturationModulation10)

        gradientStop9.Append(schemeColor14)

        gradientStopList3.Append(gradientStop7)
        gradientStopList3.Append(gradientStop8)
        gradientStopList3.Append(gradientStop9)

        ' Path Circle makes the gradient radiate in circles from the focus rectangle set by its
        ' FillToRectangle child.
        Dim pathGradientFill1 As A.PathGradientFill = New A.PathGradientFill() With {
           .Path = A.PathShadeValues.Circle}
        ' fillToRect values are insets from each edge of the shape's box, in thousandths of a
        ' percent. Left and Right of 50000 meet at the horizontal centre. Top of -80000 and Bottom
        ' of 180000 both land 80% of the height above the top edge (1 − 1.8 = −0.8). The radial
        ' highlight is therefore centred above the shape, not inside it.
        Dim fillToRectangle1 As A.FillToRectangle = New A.FillToRectangle() With {
           .Left = 50000,
           .Top = -80000,
           .Right = 50000,
           .Bottom = 180000}

        pathGradientFill1.Append(fillToRectangle1)

        gradientFill3.Append(gradientStopList3)
        gradientFill3.Append(pathGradientFill1)

        ' Background style 1003 uses only two stops, at 0% and 100%.
        Dim gradientFill4 As A.GradientFill = New A.GradientFill() With {
           .RotateWithShape = True}

        Dim gradientStopList4 As A.GradientStopList = New A.GradientStopList()

        Dim gradientStop10 As A.GradientStop = New A.GradientStop() With {
           .Position = 0}

        Dim schemeColor15 As A.SchemeColor = New A.SchemeColor() With {
           .Val = A.SchemeColorValues.PhColor}
        ' The start stop tints to 80%, a mild lightening, and then triples the saturation with
        ' 300%.
        Dim tint6 As A.Tint = New A.Tint() With {
           .Val = 80000}
        Dim saturationModulation11 As A.SaturationModulation = New A.SaturationModulation() With {
           .Val = 300000}

        schemeColor15.Append(tint6)
        schemeColor15.Append(saturationModulation11)

        gradientStop10.Append(schemeColor15)

        Dim gradientStop11 As A.GradientStop = New A.GradientStop() With {
           .Position = 100000}

        Dim schemeColor16 As A.SchemeColor = New A.SchemeColor() With {
           .Val = A.SchemeColorValues.PhColor}
        ' The end stop's shade of 30% darkens strongly, with saturation doubled at 200%.
        Dim shade7 As A.Shade = New A.Shade() With {
           .Val = 30000}
        Dim saturationModulation12 As A.SaturationModulation = New A.SaturationModulation() With {
           .Val = 200000}

        schemeColor16.Append(shade7)
        schemeColor16.Append(saturationModulation12)

        gradientStop11.Append(schemeColor16)

        gradientStopList4.Append(gradientStop10)
        gradientStopList4.Append(gradientStop11)

        Dim pathGradientFill2 As A.PathGradientFill = New A.PathGradientFill() With {
           .Path = A.PathShadeValues.Circle}
        ' All four insets at 50000 collapse the focus rectangle to the centre point, so this
        ' circular gradient spreads evenly outward from the middle.
        Dim fillToRectangle2 As A.FillToRectangle = New A.FillToRectangle() With {
           .Left = 50000,
           .Top = 50000,
           .Right = 50000,
           .Bottom = 50000}

        pathGradientFill2.Append(fillToRectangle2)

        gradientFill4.Append(gradientStopList4)
        gradientFill4.Append(pathGradientFill2)

        ' Background styles take 1001, 1002 and 1003 in this order: solid, then the radial
        ' gradient centred above the shape, then the radial gradient centred in it.
        backgroundFillStyleList1.Append(solidFill5)
        backgroundFillStyleList1.Append(gradientFill3)
        backgroundFillStyleList1.Append(gradientFill4)

        ' The format scheme requires fill, line, effect and background fill lists in this order,
        ' and each list must hold at least three styles. Shape style references pick entries by
        ' position, so removing or reordering an entry changes which style every reference
        ' resolves to.
        formatScheme1.Append(fillStyleList1)
        formatScheme1.Append(lineStyleList1)
        formatScheme1.Append(effectStyleList1)
        formatScheme1.Append(backgroundFillStyleList1)

        ' Theme elements require colour, font and format schemes in exactly this order.
        themeElements1.Append(colorScheme1)
        ' Fonts come second, between the colour scheme and the format scheme.
        themeElements1.Append(fontScheme1)
        themeElements1.Append(formatScheme1)
        ' Both elements are written empty but still must follow the theme elements in this order.
        Dim objectDefaults1 As A.ObjectDefaults = New A.ObjectDefaults()
        Dim extraColorSchemeList1 As A.ExtraColorSchemeList = New A.ExtraColorSchemeList()

        ' The theme root takes the elements container first. By this point every scheme is already
        ' inside it, so that subtree is complete.
        theme1.Append(themeElements1)
        theme1.Append(objectDefaults1)
        theme1.Append(extraColorSchemeList1)
        ' Assigning the root here is what the part saves. Nothing in this method touches the part
        ' before this line.
        themePart1.Theme = theme1
    End Sub
#End Region

End Class
