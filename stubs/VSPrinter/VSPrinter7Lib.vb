' Stand-in for the enumerations of the VSPrinter 7 ActiveX print/preview control (type library VSPrinter7Lib),
' which no package registry serves. Only the settings the add-in names, with the numbers its option files and
' casts use.
Namespace VSPrinter7Lib

    ''' <summary>vpxPDF (5) is the add-in's own value; the control itself does not export PDF.</summary>
    Public Enum ExportFormatSettings
        vpxHTML = 0
        vpxDHTML = 1
        vpxPagedHTML = 2
        vpxPagedDHTML = 3
        vpxRTF = 4
    End Enum

    ''' <summary>Horizontal part is value Mod 3 (left, centre, right); rows are top, middle, bottom.</summary>
    Public Enum TextAlignSettings
        taLeftTop = 0
        taCenterTop = 1
        taRightTop = 2
        taLeftMiddle = 3
        taCenterMiddle = 4
        taRightMiddle = 5
        taLeftBottom = 6
        taCenterBottom = 7
        taRightBottom = 8
    End Enum

    Public Enum OrientationSettings
        orPortrait = 0
        orLandscape = 1
        vpxOrientPortrait = 0
        vpxOrientLandscape = 1
    End Enum

    Public Enum PageBorderSettings
        pbNone = 0
        pbAll = 1
        pbTop = 2
        pbBottom = 3
        pbTopBottom = 4
        vpxPageBorderNone = 0
    End Enum

    ''' <summary>Windows paper codes; the page size follows from them.</summary>
    Public Enum PaperSizeSettings
        pprLetter = 1
        pprTabloid = 3
        pprLedger = 4
        pprLegal = 5
        pprStatement = 6
        pprExecutive = 7
        pprA3 = 8
        pprA4 = 9
        pprA5 = 11
        pprB4 = 12
        pprB5 = 13
    End Enum

    Public Enum DuplexSettings
        dupSimplex = 1
        dupHorizontal = 2
        dupVertical = 3
    End Enum

    Public Enum PaperBinSettings
        binUpper = 1
        binLower = 2
        binMiddle = 3
        binManual = 4
        binAuto = 7
    End Enum

    Public Enum PrintQualitySettings
        pqHigh = -4
        pqMedium = -3
        pqLow = -2
        pqDraft = -1
    End Enum

    ''' <summary>Numbered as frmPreview's zoom mode list.</summary>
    Public Enum ZoomModeSettings
        zmPercentage = 0
        zmThumbnail = 1
        zmTwoPages = 2
        zmWholePage = 3
        zmPageWidth = 4
        zmStretch = 5
    End Enum

    ''' <summary>Flags for mouse (1), keyboard (2) and mouse-wheel (4) navigation in the preview.</summary>
    Public Enum NavigationSettings
        navNone = 0
        navMouse = 1
        navKeys = 2
        navWheel = 4
    End Enum

    ''' <summary>Whether paged HTML export puts ExportNavBar around each page.</summary>
    Public Enum NavBarSettings
        nbNone = 0
        nbTopBottom = 1
    End Enum

    ''' <summary>A style keeps the font and text colour.</summary>
    Public Enum StyleFlagsSettings
        sfFont = 1
    End Enum

    Public Enum TableBorderSettings
        tbNone = 0
    End Enum

    ''' <summary>Where a picture sits in its box (scaled to fit, aspect kept): left, centre or right.</summary>
    Public Enum PictureAlignSettings
        paLeft = 0
        paCenter = 1
        paRight = 2
    End Enum

End Namespace
