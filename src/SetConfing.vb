' Holds the application's settings in one shared object and saves it to, or reads it from, a
' single file next to the executable. Callers read and change settings through
' SetConfing.Instance, which builds a default object on first use. A Load method replaces that
' object with one read from disk, and a Save method writes the current one back. Two formats are
' offered: XML through XmlSerializer and binary through BinaryFormatter. Both use the path from
' GetSettingPath, so a file must be read by the same format that wrote it.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
''' <summary>
''' BinaryFormatter needs Serializable and stores the private fields below, while XmlSerializer
''' stores the public read/write properties. Renaming a field therefore breaks existing binary
''' files, and renaming a property breaks existing XML files.
''' </summary>
<Serializable()> _
Public Class SetConfing
    ''' <summary>
    ''' The getter always returns fixed text and the setter discards any value. An XML save writes
    ''' this text into the file, but loading the file never changes what is returned.
    ''' </summary>
    Property app_Info() As String
        Get
            Return "編集禁止このファイルをいじると動作しなくなります。"
        End Get
        Set(ByVal value As String)
        End Set
    End Property
    ''' <summary>
    ''' Second fixed notice, with the same write-only-to-file behaviour as app_Info.
    ''' </summary>
    Property app_uninst() As String
        Get
            Return "ファイルを削除すればアンインストールされ個人情報は消去されます"
        End Get
        Set(ByVal value As String)
        End Set
    End Property
#Region "private部"
    ''' <summary>
    ''' Backing fields, which are what the binary format stores. A fresh instance has Nothing for
    ''' the strings, False for the Booleans and zero defaults for the numbers and points until a
    ''' file is loaded or a caller sets them.
    ''' </summary>
    Private _dirJra As String
    Private _dirXLS As String
    Private _Tan As Boolean
    Private _Wak As Boolean
    Private _Uma As Boolean
    Private _Tan2 As Boolean
    Private _Wide As Boolean
    Private _Fuk3 As Boolean
    Private _Tan3 As Boolean
    Private _JraTosu As Boolean
    Private _ExcelStart As Boolean
    Private _JraHour As Integer
    Private _JraMinute As Integer
    Private _JraStart As Integer
    Private _JraTime As Integer
    Private _ExcelSheet As Integer
    Private _ExcelView As Integer
    Private _Height As Integer
    Private _Location As Point
    Private _frmMain As Point
    Private _frmOdds As Point
#End Region
    Property dirXLS() As String
        Get
            Return (_dirXLS)
        End Get
        Set(ByVal value As String)
            _dirXLS = value
        End Set
    End Property
    Property dirJra() As String
        Get
            Return _dirJra
        End Get
        Set(ByVal value As String)
            _dirJra = value
        End Set
    End Property
    Property Tan() As Boolean
        Get
            Return _Tan
        End Get
        Set(ByVal value As Boolean)
            _Tan = value
        End Set
    End Property
    Property Wak() As Boolean
        Get
            Return _Wak
        End Get
        Set(ByVal value As Boolean)
            _Wak = value
        End Set
    End Property
    ''' <summary>
    ''' The property and field names differ here (sikiUma stores _Uma), as they do for the other
    ''' siki properties. An XML element takes the property name, and a binary record takes the field
    ''' name.
    ''' </summary>
    Property sikiUma() As Boolean
        Get
            Return _Uma
        End Get
        Set(ByVal value As Boolean)
            _Uma = value
        End Set
    End Property
    Property sikiTan2() As Boolean
        Get
            Return _Tan2
        End Get
        Set(ByVal value As Boolean)
            _Tan2 = value
        End Set
    End Property
    Property sikiWide() As Boolean
        Get
            Return _Wide
        End Get
        Set(ByVal value As Boolean)
            _Wide = value
        End Set
    End Property
    Property sikiFuk3() As Boolean
        Get
            Return _Fuk3
        End Get
        Set(ByVal value As Boolean)
            _Fuk3 = value
        End Set
    End Property
    Property sikiTan3() As Boolean
        Get
            Return _Tan3
        End Get
        Set(ByVal value As Boolean)
            _Tan3 = value
        End Set
    End Property
    Property JraTosu() As Boolean
        Get
            Return _JraTosu
        End Get
        Set(ByVal value As Boolean)
            _JraTosu = value
        End Set
    End Property
    Property JraTime() As Integer
        Get
            Return _JraTime
        End Get
        Set(ByVal value As Integer)
            _JraTime = value
        End Set
    End Property
    Property JraHour() As Integer
        Get
            Return _JraHour
        End Get
        Set(ByVal value As Integer)
            _JraHour = value
        End Set
    End Property
    Property JraMinute() As Integer
        Get
            Return _JraMinute
        End Get
        Set(ByVal value As Integer)
            _JraMinute = value
        End Set
    End Property
    Property JraStart() As Integer
        Get
            Return _JraStart
        End Get
        Set(ByVal value As Integer)
            _JraStart = value
        End Set
    End Property
    Property ExcelStart() As Boolean
        Get
            Return _ExcelStart
        End Get
        Set(ByVal value As Boolean)
            _ExcelStart = value
        End Set
    End Property
    Property ExcelView() As Integer
        Get
            Return _ExcelView
        End Get
        Set(ByVal value As Integer)
            _ExcelView = value
        End Set
    End Property
    Property ExcelSheet() As Integer
        Get
            Return _ExcelSheet
        End Get
        Set(ByVal value As Integer)
            _ExcelSheet = value
        End Set
    End Property
    Property frmMain() As Point
        Get
            Return _frmMain
        End Get
        Set(ByVal value As Point)
            _frmMain = value
        End Set
    End Property
    Property frmOdds() As Point
        Get
            Return _frmOdds
        End Get
        Set(ByVal value As Point)
            _frmOdds = value
        End Set
    End Property
    Property Height() As Integer
        Get
            Return _Height
        End Get
        Set(ByVal value As Integer)
            _Height = value
        End Set
    End Property
    Property Location() As Point
        Get
            Return _Location
        End Get
        Set(ByVal value As Point)
            _Location = value
        End Set
    End Property

    ''' <summary>
    ''' Shared, so the field belongs to the class rather than to any saved object and is not part of
    ''' either file.
    ''' </summary>
    <NonSerialized()> _
    Private Shared _instance As SetConfing
    ''' <summary>
    ''' The getter creates a default object whenever the field is Nothing, so Instance never returns
    ''' Nothing, even after Nothing is assigned. The Load methods assign through the setter, so code
    ''' that kept a reference to the earlier object still sees the old values.
    ''' </summary>
    <XmlIgnore()> _
    Public Shared Property Instance() As SetConfing
        Get
            If _instance Is Nothing Then
                _instance = New SetConfing()
            End If
            Return SetConfing._instance
        End Get
        Set(ByVal value As SetConfing)
            _instance = value
        End Set
    End Property

#Region "XMLシリアライズによる保存・読み込み"
    ''' <summary>
    ''' FileMode.Open raises an exception if the file does not exist. Instance is replaced only
    ''' after Deserialize succeeds, so any failure leaves the previous settings in place.
    ''' </summary>
    Public Shared Sub LoadFromXmlFile()
        Dim instance_ As Object

        '読み込み
        Dim settingFilePath As String = GetSettingPath()
        Dim rfs As New FileStream( _
            settingFilePath, FileMode.Open, FileAccess.Read)
        Dim x As New XmlSerializer(GetType(SetConfing))
        ' Properties that are missing from the XML keep the defaults of the newly constructed
        ' object.
        instance_ = x.Deserialize(rfs)
        rfs.Close()
        Instance = CType(instance_, SetConfing)
    End Sub
    ''' <summary>
    ''' FileMode.Create truncates any existing file, so each save rewrites the file completely. If
    ''' nothing was loaded yet, reading Instance here creates a default object and saves that.
    ''' </summary>
    Public Shared Sub SaveToXmlFile()
        '保存
        Dim settingFilePath As String = GetSettingPath()
        Dim wfs As New FileStream( _
                settingFilePath, FileMode.Create, FileAccess.Write)
        Dim x As New XmlSerializer(GetType(SetConfing))
        x.Serialize(wfs, Instance)
        wfs.Close()
    End Sub
#End Region

#Region "バイナリシリアライズによる保存・読み込み"
    ''' <summary>
    ''' Binary counterpart of LoadFromXmlFile. BinaryFormatter restores the private fields directly
    ''' and does not run the property setters. If the file holds another type, CType raises
    ''' InvalidCastException.
    ''' </summary>
    Public Shared Sub LoadFromBinaryFile()
        Dim instance_ As Object

        '読み込み
        Dim settingFilePath As String = GetSettingPath()
        Dim rfs As New FileStream( _
                settingFilePath, FileMode.Open, FileAccess.Read)
        Dim b As New BinaryFormatter()
        instance_ = b.Deserialize(rfs)
        rfs.Close()
        Instance = CType(instance_, SetConfing)
    End Sub
    ''' <summary>
    ''' Writes every instance field of Instance to the same path the XML methods use, so this
    ''' overwrites an XML settings file.
    ''' </summary>
    Public Shared Sub SaveToBinaryFile()
        '保存
        Dim settingFilePath As String = GetSettingPath()
        Dim wfs As New FileStream( _
                settingFilePath, FileMode.Create, FileAccess.Write)
        Dim b As New BinaryFormatter()
        b.Serialize(wfs, Instance)
        wfs.Close()
    End Sub
#End Region

    Private Shared Function GetSettingPath_OLD() As String
        Return ""
    End Function

    ''' <summary>
    ''' Joins the application directory, a backslash, the value of オープン.SoftName and the suffix
    ''' .ini.config. A directory D and SoftName N give D\N.ini.config. The Save methods therefore
    ''' need write access to the program folder.
    ''' </summary>
    Private Shared Function GetSettingPath() As String
        'アプリケーションのパスを取得する
        Return My.Application.Info.DirectoryPath & "\" & オープン.SoftName & ".ini.config"
    End Function
End Class
