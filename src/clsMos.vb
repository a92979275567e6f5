' Holds the fixed settings for this PowerPoint edition: display names, folder names, the Office
' executable and window class, registry key paths, XML namespace prefixes and random question
' patterns. Every member is Shared ReadOnly or a Shared function, so values are set when the class
' is first used and the fields are never reassigned. GetOfficeType returns the type whose name
' OfficeAppClassName also stores as text, so the two must change together.
Option Explicit On

Imports System.IO

Public Class clsMos
    Inherits clsMosBase

  Public Shared ReadOnly VersionCode As String = "01.001"
  Public Shared ReadOnly ModelNumber As String = "FTP2304"

  Public Shared ReadOnly AppConstName As String = "MOS PowerPoint 365"
  Public Shared ReadOnly BookConstName As String = "MOS PowerPoint 365 対策テキスト＆問題集"
  Public Shared ReadOnly VelrovikUrl As String = "https://www.publisher.example/goods/downloads/officespecialist/fpt2304/id9s7/movie/index.html"

  Public Shared ReadOnly UpdatePage As String = "https://www.publisher.example/goods/downloads/officespecialist/fpt2304/update.html"

  Public Shared ReadOnly CourseName As String = "PowerPoint 365"
  Public Shared ReadOnly TextName As String = "PowerPoint 365"
  Public Shared ReadOnly TextNameForCSV As String = "PowerPoint 365"
  Public Shared ReadOnly LevelName As String = "一般(アソシエイト)"

  ''' <summary>
  ''' These are relative folder names, each a top folder and a product subfolder joined by a
  ''' backslash; the code that combines them decides where they are rooted.
  ''' </summary>
  Public Shared ReadOnly HistoryFolderName As String = "VELROVIK Shuppan History\MOS 365-PowerPoint"
  Public Shared ReadOnly AuthFolderName As String = "VELROVIK Shuppan Auth\MOS 365-PowerPoint"
  Public Shared ReadOnly ProfilesFolderName As String = "VELROVIK Shuppan Profiles\MOS 365-PowerPoint"

  Friend Shared ReadOnly _StudyDocumentsFolderName As String = "VELROVIK Shuppan Documents"
  ''' <summary>
  ''' Unlike the relative names around it, this is an absolute path on drive C.
  ''' </summary>
  Friend Shared ReadOnly _StudyDataFolderName As String = "C:\VELROVIK Shuppan Program"
  Friend Shared ReadOnly _3DObjectFolderName As String = "3D Objects"
  Friend Shared ReadOnly _StudyFolderName As String = "MOS 365-PowerPoint(2)"

  Public Shared ReadOnly PrintTitleName As String = "MOS PowerPoint 365"

  Friend Shared ReadOnly _IconName As String = "MOS365.icon.ico"

  Public Shared ReadOnly OfficeAppClassName As String = "clsPowerPointWindow"
  ''' <summary>
  ''' This matches the 16.0 segment embedded in the Office registry keys below, so a version change
  ''' means editing those keys too.
  ''' </summary>
  Friend Shared ReadOnly _OfficeVersion As String = "16.0"
  Public Shared ReadOnly OfficeProductName As String() = {"365", "2021", "2024"}

  ''' <summary>
  ''' Holds two alternative patterns, each a dictionary of three integer pairs. ReadOnly fixes only
  ''' the field reference; the list and its dictionaries can still be changed.
  ''' </summary>
  Public Shared ReadOnly _RandomQuestPatterns As New List(Of Dictionary(Of Integer, Integer)) From {
    New Dictionary(Of Integer, Integer) From {{5, 2}, {6, 3}, {7, 1}},
    New Dictionary(Of Integer, Integer) From {{1, 1}, {5, 2}, {6, 4}}
  }
  ''' <summary>
  ''' Starts empty, so no must-select pattern is defined here. Each entry would pair an integer with
  ''' a list of integer pairs.
  ''' </summary>
  Public Shared ReadOnly _RandomMustSelectQuestPatterns As New List(Of Tuple(Of Integer, List(Of Tuple(Of Integer, Integer))))

  Public Shared ReadOnly StandardList As String() = {"プレゼンテーションの管理",
                                                     "スライドの管理",
                                                     "テキスト、図形、画像の挿入と書式設定",
                                                     "表、グラフ、SmartArt、3Dモデル、メディアの挿入",
                                                     "画面切り替えやアニメーションの適用"}


  ''' <summary>
  ''' FromArgb with three arguments sets alpha to 255, so this is an opaque colour of red 210, green
  ''' 71, blue 38.
  ''' </summary>
  Public Shared ReadOnly InstructionFormLineColor As Color = Color.FromArgb(210, 71, 38)


  Public Shared ReadOnly OfficeAppName As String = "PowerPoint"

  Public Shared ReadOnly OfficeFileName As String = "POWERPNT.EXE"

  ''' <summary>
  ''' The window class name of PowerPoint's main frame window.
  ''' </summary>
  Public Shared ReadOnly WindowClassName As String = "PPTFrameClass"

  Public Shared ReadOnly InnerWindowTitle As String = "PowerPoint"

  ''' <summary>
  ''' These key paths carry no hive. All of them embed 16.0 except PowerPointSpellingOptionsPath,
  ''' which sits under the shared proofing tools key.
  ''' </summary>
  Public Shared ReadOnly OfficeInstallRootKey As String = "Software\Microsoft\Office\16.0\PowerPoint\InstallRoot"

  Public Shared ReadOnly OfficeOptionsKey As String = "Software\Microsoft\Office\16.0\PowerPoint\Options"

  Public Shared ReadOnly OfficeStatusBarKey As String = "Software\Microsoft\Office\16.0\PowerPoint\StatusBar"

  Public Shared ReadOnly OfficeReadingLocationsKey As String = "Software\Microsoft\Office\16.0\PowerPoint\Reading Locations"

  Public Shared ReadOnly OfficeSecurityKey As String = "Software\Microsoft\Office\16.0\PowerPoint\Security"

  Public Shared ReadOnly OfficeRecentFolderListKey As String = "Software\Microsoft\Office\16.0\PowerPoint\RecentFolderList"

  Public Shared ReadOnly PowerPointSpellingOptionsPath As String = "Software\Microsoft\Shared Tools\Proofing Tools\1.0\Office"

  Public Shared ReadOnly OfficeSlideLibraryKey As String = "Software\Microsoft\Office\16.0\PowerPoint\Slide Libraries\Taskpane MRU"

  ''' <summary>
  ''' This is the Change subkey of OfficeSlideLibraryKey.
  ''' </summary>
  Public Shared ReadOnly OfficeSlideLibraryKey2 As String = "Software\Microsoft\Office\16.0\PowerPoint\Slide Libraries\Taskpane MRU\Change"

  Public Shared ReadOnly OfficeErrorCheckingKey As String = "Software\Microsoft\Office\16.0\PowerPoint\Error Checking"

  ''' <summary>
  ''' The file name of Office's ribbon and Quick Access Toolbar customisation file for PowerPoint.
  ''' </summary>
  Public Shared ReadOnly OfficeQuickPartsFileName As String = "PowerPoint.officeUI"

  ''' <summary>
  ''' Despite its name, MachineUuid holds a registry key path, not an identifier.
  ''' </summary>
  Public Shared ReadOnly MachineUuid As String = "SYSTEM\HardwareConfig"
  Public Shared ReadOnly ProductRootKey As String = "SOFTWARE\PELVITIA LEARNING MEDIA\PP365S"
  ''' <summary>
  ''' ProductRootKey gives a key path and this gives a value name under it.
  ''' </summary>
  Public Shared ReadOnly ProductVersionKey As String = "ProductVersion"

  ''' <summary>
  ''' Holds thirteen inner arrays, each exactly a prefix followed by its namespace URI. They cover
  ''' the package, markup compatibility, relationships, VML, PresentationML, DrawingML and 2010
  ''' extension namespaces.
  ''' </summary>
  Public Shared ReadOnly XmlNamespaceList As String()() = {New String() {"pkg", "http://schemas.microsoft.com/office/2006/xmlPackage"},
                                                          New String() {"mc", "http://schemas.openxmlformats.org/markup-compatibility/2006"},
                                                          New String() {"r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships"},
                                                          New String() {"o", "urn:schemas-microsoft-com:office:office"},
                                                          New String() {"v", "urn:schemas-microsoft-com:vml"},
                                                          New String() {"p", "http://schemas.openxmlformats.org/presentationml/2006/main"},
                                                          New String() {"a", "http://schemas.openxmlformats.org/drawingml/2006/main"},
                                                          New String() {"c", "http://schemas.openxmlformats.org/drawingml/2006/chart"},
                                                          New String() {"dgm", "http://schemas.openxmlformats.org/drawingml/2006/diagram"},
                                                          New String() {"pic", "http://schemas.openxmlformats.org/drawingml/2006/picture"},
                                                          New String() {"xdr", "http://schemas.openxmlformats.org/drawingml/2006/spreadsheetDrawing"},
                                                          New String() {"a14", "http://schemas.microsoft.com/office/drawing/2010/main"},
                                                          New String() {"p14", "http://schemas.microsoft.com/office/powerpoint/2010/main"}}

  ''' <summary>
  ''' An empty jagged array, so this edition lists no sub-window entries.
  ''' </summary>
  Public Shared ReadOnly SubWindowHandleList As String()() = {}




  Public Shared Function GetOfficeType() As Type
    Return GetType(clsPowerPointWindow)
  End Function

  Public Shared Function GetTemplatesChartsFolderPath() As String
    ' ApplicationData is the current user's roaming profile folder, so the result is its
    ' Microsoft\Templates\Charts subfolder.
    Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Templates", "Charts")
  End Function
End Class
