' Holds the program's drawing and calculation options and stores them as XML in settings.xml, in
' the application directory. ReadFromFile is the entry point: it applies defaults, creates the
' file from them if it is missing, deserializes the file into a temporary SettingsClass, copies
' each value across, and then repairs the text settings through CheckingTextSettings.
' WriteIntoFile serializes the current instance back to the same path with XmlSerializer.
' TextSettingsClass and HatchSettingsClass are nested option groups, each written as its own child
' element, and each SettingsClass owns four text groups and two hatch groups.
Imports System.IO
Imports System.Xml.Serialization

Imports System.Windows.Forms

''' <summary>
''' Existing settings.xml files are tied to this class by the root element name; if it changes,
''' ReadFromFile cannot deserialize them, so it shows the read error and falls back to defaults.
''' </summary>
<XmlRoot("Cartogramma.NET_Settings")>
Public Class SettingsClass

#Region "Properties"
    <XmlElement("EGPointText")>
    Public EGPointText As New TextSettingsClass
    <XmlElement("FGPointText")>
    Public FGPointText As New TextSettingsClass
    <XmlElement("DeltaPointText")>
    Public DeltaPointText As New TextSettingsClass
    <XmlElement("VolumeText")>
    Public VolumeText As New TextSettingsClass

    ''' <summary>
    ''' XmlSerializer writes only public fields and read/write properties, so these private fields
    ''' reach settings.xml through the public properties below, under the property names (for
    ''' example MinVolumeValue), and not through the attributes placed here.
    ''' </summary>
    <XmlElement("MinVolumeValue")>
    Private p_minvolval As Double
    Private p_minpointsdistvalue As Double
    <XmlElement("MinPointsDist")>
    Private p_minpointsdist As Boolean
    <XmlElement("ContourPoints")>
    Private p_contourpoints As Boolean

    <XmlElement("FillHatch")>
    Public FillHatch As New HatchSettingsClass
    <XmlElement("CutHatch")>
    Public CutHatch As New HatchSettingsClass

    ''' <summary>
    ''' As New Boolean yields False, the same as leaving the field unassigned.
    ''' </summary>
    <XmlElement("PTableInsertion")>
    Private p_ptableinsertion As New Boolean

    <XmlElement("ElevationsGrouping")>
    Private p_elevationsgrouping As Boolean

    <XmlElement("ContourLinetypeScale")>
    Private p_contourlinetypescale As Double

    Public Property MinVolumeValue As Double
        Get
            Return p_minvolval
        End Get
        Set(ByVal value As Double)
            p_minvolval = value
        End Set
    End Property
    Public Property MinPointsDistValue() As Double
        Get
            Return p_minpointsdistvalue
        End Get
        Set(ByVal value As Double)
            p_minpointsdistvalue = value
        End Set
    End Property
    Public Property MinPointsDist() As Boolean
        Get
            Return p_minpointsdist
        End Get
        Set(ByVal value As Boolean)
            p_minpointsdist = value
        End Set
    End Property
    Public Property ContourPoints() As Boolean
        Get
            Return p_contourpoints
        End Get
        Set(ByVal value As Boolean)
            p_contourpoints = value
        End Set
    End Property
    Public Property PTableInsertion() As Boolean
        Get
            Return p_ptableinsertion
        End Get
        Set(ByVal value As Boolean)
            p_ptableinsertion = value
        End Set
    End Property
    Public Property ElevationsGrouping() As Boolean
        Get
            Return p_elevationsgrouping
        End Get
        Set(ByVal value As Boolean)
            p_elevationsgrouping = value
        End Set
    End Property

    Public Property ContourLinetypeScale() As Double
        Get
            Return p_contourlinetypescale
        End Get
        Set(ByVal value As Double)
            p_contourlinetypescale = value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Overwrites settings.xml in the application directory with every public field and property of
    ''' this instance. Any exception is shown in a message box rather than rethrown, so callers
    ''' cannot tell whether the write succeeded.
    ''' </summary>
    Public Sub WriteIntoFile()
        Try
            Dim FS As New StreamWriter(My.Application.Info.DirectoryPath & "\settings.xml")
            Dim XS As New XmlSerializer(Me.GetType())

            XS.Serialize(FS, Me)
            FS.Close()
        Catch ex As Exception
            MsgBox(CurrentLanguage.XMLWriteError, MsgBoxStyle.Critical, CurrentLanguage.AppName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads settings.xml into this instance. If the file is absent, it is first written from the
    ''' defaults and then read back; if it still cannot be found, the defaults are kept.
    ''' </summary>
    Public Sub ReadFromFile()
        ' Defaults are applied first so that the early exit below still leaves usable values in
        ' every member.
        SetDefaultSettings()
        If File.Exists(My.Application.Info.DirectoryPath & "\settings.xml") = False Then
            SetDefaultSettings()
            WriteIntoFile()
            If File.Exists(My.Application.Info.DirectoryPath & "\settings.xml") = False Then
                Exit Sub
            End If
        End If
        Dim FS As New StreamReader(My.Application.Info.DirectoryPath & "\settings.xml")
        ' The file is deserialized into a separate instance rather than into Me, so a bad file
        ' fails before any value of the current settings is replaced. Values are copied over only
        ' after Deserialize returns.
        Dim WS As New SettingsClass
        Dim XS As New XmlSerializer(WS.GetType())
        Try
            ' The new instance is built by its constructor, not by SetDefaultSettings, so an
            ' element missing from the file comes back as 0, False or Nothing. Afterwards
            ' CheckingTextSettings repairs only the four text groups.
            WS = XS.Deserialize(FS)
            FS.Close()
            ' The nested groups are taken over by reference from the temporary instance rather
            ' than copied member by member.
            Me.EGPointText = WS.EGPointText
            Me.FGPointText = WS.FGPointText
            Me.DeltaPointText = WS.DeltaPointText
            Me.VolumeText = WS.VolumeText

            Me.MinPointsDist = WS.MinPointsDist
            Me.ContourPoints = WS.ContourPoints
            Me.MinVolumeValue = WS.MinVolumeValue
            Me.MinPointsDistValue = WS.MinPointsDistValue
            Me.MinPointsDist = WS.MinPointsDist

            Me.FillHatch = WS.FillHatch
            Me.CutHatch = WS.CutHatch

            Me.PTableInsertion = WS.PTableInsertion

            Me.ElevationsGrouping = WS.ElevationsGrouping

            Me.ContourLinetypeScale = WS.ContourLinetypeScale

        Catch ex As Exception
            FS.Close()
            MsgBox(CurrentLanguage.XMLReadError, MsgBoxStyle.Critical, CurrentLanguage.AppName)
            ' On any read failure the defaults replace whatever had been assigned, and the repair
            ' pass below still runs.
            SetDefaultSettings()
        End Try
        CheckingTextSettings()
    End Sub

    ''' <summary>
    ''' Resets every option to its built-in value in place. The existing nested group objects are
    ''' modified, not replaced. Volume text gets height 1.5, and the three point texts get 1.0.
    ''' </summary>
    Public Sub SetDefaultSettings()
        EGPointText.TextHeight = 1.0
        EGPointText.TextPrecions = "0.00"
        EGPointText.TextStyle = "CARTOGRAM"
        FGPointText.TextHeight = 1.0
        FGPointText.TextPrecions = "0.00"
        FGPointText.TextStyle = "CARTOGRAM"
        DeltaPointText.TextHeight = 1.0
        DeltaPointText.TextPrecions = "0.00"
        DeltaPointText.TextStyle = "CARTOGRAM"
        VolumeText.TextHeight = 1.5
        VolumeText.TextPrecions = "0.00"
        VolumeText.TextStyle = "CARTOGRAM"

        MinPointsDist = False
        MinPointsDistValue = 1.0
        ContourPoints = False
        MinVolumeValue = 1.0

        PTableInsertion = False

        ElevationsGrouping = True

        FillHatch.HatchScale = 1.0
        FillHatch.HatchAngle = 0.0
        CutHatch.HatchScale = 1.0
        CutHatch.HatchAngle = 0.0
        ContourLinetypeScale = 2.0
    End Sub

    Public Sub CheckingTextSettings()
        ' These are the accepted precision patterns, from no decimals ("0") up to eight. Any other
        ' value, including Nothing from a file without the element, becomes "0.00".
        Dim precision() As String = {"0", "0.0", "0.00", "0.000", "0.0000", "0.00000", "0.000000", "0.0000000", "0.00000000"}
        ' Only an exact zero height is replaced, which is what a missing TextHeight element
        ' produces. A negative height passes unchanged.
        If DeltaPointText.TextHeight = 0.0 Then
            DeltaPointText.TextHeight = 1.0
        End If
        ' In Visual Basic a Nothing string compares equal to "", so a style missing from the file
        ' is also replaced by CARTOGRAM here.
        If DeltaPointText.TextStyle = "" Then
            Try
                DeltaPointText.TextStyle = "CARTOGRAM"
            Catch ex As Exception
                DeltaPointText.TextStyle = "Standard"
            End Try

        End If
        If precision.Contains(DeltaPointText.TextPrecions) = False Then
            DeltaPointText.TextPrecions = "0.00"
        End If
        If EGPointText.TextHeight = 0.0 Then
            EGPointText.TextHeight = 1.0
        End If
        If EGPointText.TextStyle = "" Then
            Try
                EGPointText.TextStyle = "CARTOGRAM"
            Catch ex As Exception
                EGPointText.TextStyle = "Standard"
            End Try
        End If
        If precision.Contains(EGPointText.TextPrecions) = False Then
            EGPointText.TextPrecions = "0.00"
        End If
        If FGPointText.TextHeight = 0.0 Then
            FGPointText.TextHeight = 1.0
        End If
        If FGPointText.TextStyle = "" Then
            Try
                FGPointText.TextStyle = "CARTOGRAM"
            Catch ex As Exception
                FGPointText.TextStyle = "Standard"
            End Try
        End If
        If precision.Contains(FGPointText.TextPrecions) = False Then
            FGPointText.TextPrecions = "0.00"
        End If
        ' Volume text keeps its own fallback height of 1.5, matching SetDefaultSettings.
        If VolumeText.TextHeight = 0.0 Then
            VolumeText.TextHeight = 1.5
        End If
        If VolumeText.TextStyle = "" Then
            Try
                VolumeText.TextStyle = "CARTOGRAM"
            Catch ex As Exception
                VolumeText.TextStyle = "Standard"
            End Try
        End If
        If precision.Contains(VolumeText.TextPrecions) = False Then
            VolumeText.TextPrecions = "0.00"
        End If


    End Sub
#End Region

End Class

''' <summary>
''' One text format group made of a style name, a height and a precision pattern, each serialized as
''' a child element of the group.
''' </summary>
Public Class TextSettingsClass
#Region "Properties"
    Private p_style As String
    Private p_height As Double
    Private p_precision As String

    <XmlElement("TextStyle")>
    Public Property TextStyle() As String
        Get
            Return p_style
        End Get
        Set(ByVal value As String)
            p_style = value
        End Set
    End Property
    <XmlElement("TextHeight")>
    Public Property TextHeight() As Double
        Get
            Return p_height
        End Get
        Set(ByVal value As Double)
            p_height = value
        End Set
    End Property
    ''' <summary>
    ''' The value is stored under the element TextPrecision whatever the property is called.
    ''' Renaming the property keeps existing files readable as long as this attribute is kept.
    ''' </summary>
    <XmlElement("TextPrecision")>
    Public Property TextPrecions() As String
        Get
            Return p_precision
        End Get
        Set(ByVal value As String)
            p_precision = value
        End Set
    End Property
#End Region
End Class

''' <summary>
''' Scale and angle for one hatch pattern. SettingsClass keeps two instances, FillHatch and
''' CutHatch, and both default to scale 1.0 and angle 0.0.
''' </summary>
Public Class HatchSettingsClass
#Region "Properties"
    <XmlElement("HatchScale")>
    Public Property HatchScale() As Double
        Get
            Return p_scale
        End Get
        Set(ByVal value As Double)
            p_scale = value
        End Set
    End Property
    Private p_scale As Double

    <XmlElement("HatchAngle")>
    Public Property HatchAngle() As Double
        Get
            Return p_angle
        End Get
        Set(ByVal value As Double)
            p_angle = value
        End Set
    End Property
    Private p_angle As Double
#End Region
End Class
