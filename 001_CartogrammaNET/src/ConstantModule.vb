' Holds program-wide constants and shared mutable state as module-level Friend members, so all
' code in the assembly reads the same layer names, data keys and settings. Members with New or an
' expression as initializer get their values once, when the module is first accessed. The two
' entity lists have no initializer and start as Nothing.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput


Friend Module ConstantModule
#Region "Civil properties"

  Friend Const c_C3D_Year As String = "2017"
    ''' <summary>
    ''' Text in the form of a COM ProgID for the Civil application object.
    ''' </summary>
    Friend Const c_AeccVersion As String = "AeccXUiLand.AeccApplication.11.0"

#End Region

#Region "AutoCAD properties"

  Friend Const c_RVersion As Integer = 21
  Friend Const c_RVersion2 As Integer = 0

#End Region

#Region "Language"
    Friend CurrentLanguage As LanguageClass
#End Region

#Region "Temp Entities for deleting"

    'List of all temporary entities for Deleting
    Friend EntsToDeleteNET As List(Of Entity)
    ''' <summary>
    ''' Both lists are declared without New, so they stay Nothing until other code assigns them, and
    ''' calling Add before that throws NullReferenceException.
    ''' </summary>
    Friend EntsToDeleteCOM As List(Of Entity)

#End Region

#Region "Declaration of Internal Types"

  ''' <summary>
  ''' A single shared instance is created at module initialization and reused for the rest of the
  ''' session.
  ''' </summary>
  Friend Settings As New SettingsClass

    ''' <summary>
    ''' Highest elevation of the selected polyline
    ''' </summary>
    ''' <remarks></remarks>
    Friend BoundaryElevation As Double

#End Region

#Region "Declaration of Constants"

  Friend NameTextStyle As String = "CARTOGRAM"

  Friend NameLayerEGPoints As String = "CARTOGRAM_ELEV_GROUND"
  Friend NameLayerFGPoints As String = "CARTOGRAM_ELEV_DESIGN"
  Friend NameLayerDeltaPoints As String = "CARTOGRAM_ELEV_DIFFERENCE"
  Friend NameLayerPoints As String = "CARTOGRAM_ELEVS"
  Friend NameLayerContours As String = "CARTOGRAM_CONTOURS"
  Friend NameLayerHatchFill As String = "CARTOGRAM_HATCH_FILL"
  Friend NameLayerHatchCut As String = "CARTOGRAM_HATCH_CUT"
  Friend NameLayerMesh As String = "CARTOGRAM_MESH"
  Friend NameLayerTable As String = "CARTOGRAM_TABLE"
  Friend NameLayerPointsTable As String = "CARTOGRAM_POINTSTABLE"
  Friend NameElevationsBlock As String = "CARTOGRAM_ELEVATIONS_GROUP"

  ''' <summary>
  ''' This is evaluated once from the local clock when the module initializes, so it stays the same
  ''' for the whole session. The parts are joined with no separators or zero padding.
  ''' </summary>
  Friend NewStyleName As String = CStr(Now.Day) & CStr(Now.Month) & _
                                  CStr(Now.Year) & CStr(Now.Hour) & _
                                  CStr(Now.Minute) & CStr(Now.Second)
  Friend NameHatchDefault As String = "ANSI31"

  Friend XDataKey As String = "Cartogramm.NET.2014"
  ''' <summary>
  ''' The suffixes BNDR, BNDRORG and SPLITTER keep these keys distinct from the base key and from
  ''' each other.
  ''' </summary>
  Friend XDataKeyBndr As String = "Cartogramm.NET.2014.BNDR"
  Friend XDataKeyBndrOriginal As String = "Cartogramm.NET.2014.BNDRORG"
  Friend XDataKeySplitter As String = "Cartogramm.NET.2014.SPLITTER"

  ''' <summary>
  ''' Starts False. It is a shared, writable flag that any code in the assembly can set.
  ''' </summary>
  Friend InternalProcess As Boolean = False

#End Region

End Module
