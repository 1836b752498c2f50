' Stand-in for the mind-mapping host's interop library: the enumerations the add-in names.
' Values are the stand-in's own; the add-in relies only on MmTaskPriority N = N and on the
' MmStockIcon member names (each name without its "mmStockIcon" prefix is the icon's URN tail,
' so mmStockIconFlagGreen is "urn:mindjet:FlagGreen" in the map XML).

Namespace Mindjet.MindManager.Interop

    Public Enum MmEventTime
        mmEventTimeBefore = 1
        mmEventTimeAfter = 2
    End Enum

    Public Enum MmEventFlag
        mmEventFlagIdle = &H1
        mmEventFlagDocumentActivated = &H2
        mmEventFlagDocumentClosed = &H4
        mmEventFlagDocumentSelectionChanged = &H8
        mmEventFlagObjectModified = &H10
        mmEventFlagObjectAdded = &H20
        mmEventFlagObjectDeleted = &H40
    End Enum

    Public Enum MmDocumentObjectType
        mmDocumentObjectTypeUnknown = 0
        mmDocumentObjectTypeTopic = 1
        mmDocumentObjectTypeRelationship = 2
        mmDocumentObjectTypeBoundary = 3
    End Enum

    Public Enum MmStockIcon
        mmStockIconUnknown = 0
        mmStockIconArrowDown = 2
        mmStockIconArrowLeft = 3
        mmStockIconArrowRight = 4
        mmStockIconArrowUp = 5
        mmStockIconArrowDownLeft = 6
        mmStockIconArrowDownRight = 7
        mmStockIconArrowUpLeft = 8
        mmStockIconArrowUpRight = 9
        mmStockIconCalendar = 10
        mmStockIconCheckMark = 11
        mmStockIconClock = 12
        mmStockIconStop = 13
        mmStockIconInformation = 14
        mmStockIconQuestion = 15
        mmStockIconExclamation = 16
        mmStockIconEmergency = 17
        mmStockIconIdea = 18
        mmStockIconLightbulb = 19
        mmStockIconPhone = 20
        mmStockIconMail = 21
        mmStockIconHome = 22
        mmStockIconDollar = 23
        mmStockIconEuro = 24
        mmStockIconPound = 25
        mmStockIconYen = 26
        mmStockIconKey = 27
        mmStockIconLock = 28
        mmStockIconUnlock = 29
        mmStockIconMagnifier = 30
        mmStockIconPencil = 31
        mmStockIconDocument = 32
        mmStockIconFolder = 33
        mmStockIconAttachment = 34
        mmStockIconBookmark = 35
        mmStockIconThumbsup = 36
        mmStockIconThumbsdown = 37
        mmStockIconFlagBlack = 38
        mmStockIconFlagBlue = 39
        mmStockIconFlagGreen = 40
        mmStockIconFlagOrange = 41
        mmStockIconFlagPurple = 42
        mmStockIconFlagRed = 43
        mmStockIconFlagYellow = 44
        mmStockIconSmileyHappy = 45
        mmStockIconSmileyNeutral = 46
        mmStockIconSmileySad = 47
        mmStockIconSmileyAngry = 48
        mmStockIconSmileyScreaming = 49
        mmStockIconStarBlue = 50
        mmStockIconStarGreen = 51
        mmStockIconStarOrange = 52
        mmStockIconStarPurple = 53
        mmStockIconStarRed = 54
        mmStockIconStarYellow = 55
        mmStockIconMeeting = 56
        mmStockIconPerson = 57
        mmStockIconTeam = 58
        mmStockIconHandshake = 59
        mmStockIconTraffic = 60
        mmStockIconHourglass = 61
        mmStockIconAlarm = 62
        mmStockIconBomb = 63
        mmStockIconHeart = 64
        mmStockIconCheck1 = 65
        mmStockIconCheck2 = 66
        mmStockIconCross = 67
        mmStockIconPlus = 68
        mmStockIconMinus = 69
        mmStockIconRefresh = 70
        mmStockIconRocket = 71
    End Enum

    Public Enum MmDirectory
        mmDirectoryApplication = 1
        mmDirectoryBackgroundImages = 2
        mmDirectoryIcons = 3
        mmDirectoryImages = 4
        mmDirectoryMapMarkerLists = 5
        mmDirectoryMapParts = 6
        mmDirectoryShapes = 7
        mmDirectoryStyles = 8
        mmDirectoryTemplates = 9
    End Enum

    Public Enum MmCustomPropertyFormatType
        mmCustomPropertyFormatTypeText = 0
        mmCustomPropertyFormatTypeMultiLineText = 1
        mmCustomPropertyFormatTypeInteger = 2
        mmCustomPropertyFormatTypeBoolean = 3
    End Enum

    Public Enum MmCustomPropertiesViewMode
        mmCustomPropertiesViewModeNone = 0
        mmCustomPropertiesViewModeAll = 1
    End Enum

    Public Enum MmDataContainerType
        mmDataContainerTypeCustomProperties = 1
    End Enum

    Public Enum MmBusinessTypeUi
        mmBusinessTypeUiMenuEdit = &H1
        mmBusinessTypeUiMenuRefresh = &H2
        mmBusinessTypeUiMenuRemove = &H4
    End Enum

    Public Enum MmDocumentType
        mmDocumentTypeMap = 1
        mmDocumentTypeMapTemplate = 2
        mmDocumentTypeMapPart = 3
    End Enum

    Public Enum MmMapMarkerGroupType
        mmMapMarkerGroupTypeIcon = 1
        mmMapMarkerGroupTypeSingleIcon = 2
        mmMapMarkerGroupTypeTextLabel = 3
        mmMapMarkerGroupTypeResource = 4
        mmMapMarkerGroupTypePriority = 5
        mmMapMarkerGroupTypePercentageComplete = 6
    End Enum

    Public Enum MmIconType
        mmIconTypeStock = 1
        mmIconTypeCustom = 2
    End Enum

    Public Enum MmRange
        mmRangeAllTopics = 1
        mmRangeSelection = 2
    End Enum

    Public Enum MmTaskPriority
        mmTaskPriorityNone = 0
        mmTaskPriority1 = 1
        mmTaskPriority2 = 2
        mmTaskPriority3 = 3
        mmTaskPriority4 = 4
        mmTaskPriority5 = 5
        mmTaskPriority6 = 6
        mmTaskPriority7 = 7
        mmTaskPriority8 = 8
        mmTaskPriority9 = 9
    End Enum

    Public Enum MmViewMode
        mmViewModeMapView = 1
        mmViewModeOutlineView = 2
    End Enum

    Public Enum MmDynamicMenu
        mmDynamicMenuContextTopic = 1
    End Enum

End Namespace
