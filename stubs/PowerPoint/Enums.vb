' Stand-in for the PowerPoint interop object model (enumerations, with PowerPoint's own values), so
' the program builds and runs where PowerPoint cannot.
Namespace Microsoft.Office.Interop.PowerPoint

    Public Enum PpAdvanceMode
        ppAdvanceOnClick = 1
        ppAdvanceOnTime = 2
    End Enum

    Public Enum PpAlertLevel
        ppAlertsNone = 1
        ppAlertsAll = 2
    End Enum

    Public Enum PpDateTimeFormat
        ppDateTimeHmm = 10
        ppDateTimeHmmss = 11
        ppDateTimehmmAMPM = 12
        ppDateTimehmmssAMPM = 13
    End Enum

    Public Enum PpEntryEffect
        ppEffectNone = 0
        ppEffectCoverLeftUp = 1285
        ppEffectBoxOut = 3073
        ppEffectBoxIn = 3074
        ppEffectCircleOut = 3845
        ppEffectDiamondOut = 3846
        ppEffectPlusOut = 3851
    End Enum

    Public Enum PpGuideOrientation
        ppHorizontalGuide = 1
        ppVerticalGuide = 2
    End Enum

    Public Enum PpMediaTaskStatus
        ppMediaTaskStatusDone = 3
    End Enum

    Public Enum PpMediaType
        ppMediaTypeSound = 2
    End Enum

    Public Enum PpParagraphAlignment
        ppAlignLeft = 1
        ppAlignCenter = 2
        ppAlignRight = 3
    End Enum

    Public Enum PpPlaceholderType
        ppPlaceholderTitle = 1
        ppPlaceholderCenterTitle = 3
        ppPlaceholderVerticalTitle = 5
        ppPlaceholderObject = 7
        ppPlaceholderSlideNumber = 13
        ppPlaceholderFooter = 15
        ppPlaceholderDate = 16
    End Enum

    Public Enum PpPrintColorType
        ppPrintBlackAndWhite = 2
    End Enum

    Public Enum PpPrintHandoutOrder
        ppPrintHandoutVerticalFirst = 1
        ppPrintHandoutHorizontalFirst = 2
    End Enum

    Public Enum PpPrintOutputType
        ppPrintOutputSlides = 1
        ppPrintOutputNotesPages = 5
    End Enum

    Public Enum PpPrintRangeType
        ppPrintAll = 1
        ppPrintSelection = 2
        ppPrintSlideRange = 4
    End Enum

    ''' <summary>
    ''' PowerPoint's PpSaveAsFileType names many formats, such as ppSaveAsPresentation and
    ''' ppSaveAsPDF, but this stub defines only ppSaveAsDefault. Its other enums likewise hold only
    ''' a few of PowerPoint's members, so code naming any other member will not build.
    ''' </summary>
    Public Enum PpSaveAsFileType
        ppSaveAsDefault = 11
    End Enum

    Public Enum PpSlideLayout
        ppLayoutTitleOnly = 11
        ppLayoutBlank = 12
        ppLayoutTwoObjects = 29
    End Enum

    Public Enum PpSlideShowAdvanceMode
        ppSlideShowManualAdvance = 1
    End Enum

    Public Enum PpSlideShowType
        ppShowTypeSpeaker = 1
        ppShowTypeKiosk = 3
        ppShowTypeWindow2 = 4
    End Enum

    Public Enum PpSlideSizeType
        ppSlideSizeCustom = 7
        ppSlideSizeOnScreen16x10 = 16
    End Enum

    Public Enum PpViewType
        ppViewSlideSorter = 7
        ppViewNormal = 9
        ppViewPrintPreview = 10
    End Enum

    Public Enum XlAxisGroup
        xlPrimary = 1
    End Enum

    Public Enum XlAxisType
        xlCategory = 1
        xlValue = 2
    End Enum

    Public Enum XlLegendPosition
        xlLegendPositionBottom = -4107
        xlLegendPositionRight = -4152
    End Enum

    Public Enum MsoAnimEffect
        msoAnimEffectFly = 2
        msoAnimEffectWipe = 22
        msoAnimEffectAscend = 39
        msoAnimEffectDescend = 42
        msoAnimEffectFadedZoom = 48
        msoAnimEffectSpin = 61
        msoAnimEffectFlashBulb = 75
    End Enum

    Public Enum MsoAnimDirection
        msoAnimDirectionRight = 2
        msoAnimDirectionLeft = 4
    End Enum

    Public Enum MsoAnimTriggerType
        msoAnimTriggerOnPageClick = 1
    End Enum

End Namespace
