' Describes a composed scene: an aspect ratio, a version attribute and an array of nodes, each
' giving a file name, a position, a size and a stacking order. SceneGraph serializes the whole
' tree, nodes included, through one shared XmlSerializer. ToXML underlies the file save, the
' string without a declaration and Clone, and the two Shared loaders read that same format back.
' SceneGraphSceneNode is a plain data holder with defaults for every member, so a node built by
' its parameterless constructor serializes without nulls.
Imports System.Xml.Serialization
Public Class SceneGraph
    Implements ICloneable

    ''' <summary>
    ''' Default of roughly 4:3, kept until an assigned or deserialized value replaces it.
    ''' </summary>
    Private aspectRatioField As Double = 1.3333
    ''' <summary>
    ''' Nothing on a new instance until a value is assigned, so code reading SceneNode must allow
    ''' for an empty reference.
    ''' </summary>
    Private sceneNodeField() As SceneGraphSceneNode
    Private versionField As Integer = 1

    Private Shared oSerialize As New XmlSerializer(GetType(SceneGraph))

    <System.Xml.Serialization.XmlElementAttribute()> Public Property AspectRatio() As Double
        Get
            Return Me.aspectRatioField
        End Get
        Set(ByVal value As Double)
            Me.aspectRatioField = value
        End Set
    End Property

    ''' <summary>
    ''' Giving an element name to an array property writes each node as a repeated SceneNode element
    ''' directly under the root, with no wrapping element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("SceneNode")> Public Property SceneNode() As SceneGraphSceneNode()
        Get
            Return Me.sceneNodeField
        End Get
        Set(ByVal value() As SceneGraphSceneNode)
            Me.sceneNodeField = value
        End Set
    End Property

    ''' <summary>
    ''' Written as an attribute of the root element rather than as a child element; a new graph
    ''' reports 1.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> Public Property version() As Integer
        Get
            Return Me.versionField
        End Get
        Set(ByVal value As Integer)
            Me.versionField = value
        End Set
    End Property


    Public Function ToXML() As String
        Dim SW As New System.IO.StringWriter
        oSerialize.Serialize(SW, Me)
        Dim sXml As String = SW.ToString
        SW.Close()
        SW = Nothing
        Return sXml
    End Function

    Public Function ToXMLWithoutPI() As String

        Dim s As String
        Try
            Dim xDom As New Xml.XmlDocument
            ' Reparse to drop the XML declaration and keep only the root markup; any error gives
            ' an empty string.
            xDom.LoadXml(ToXML)
            s = xDom.DocumentElement.OuterXml
        Catch ex As Exception
            s = ""
        End Try

        Return s

    End Function

    Public Sub SaveToFile(ByVal sPath As String)
        ' UTF-16 default, matching the encoding that StringWriter names in the declaration ToXML
        ' produces.
        SaveToFile(sPath, System.Text.Encoding.Unicode)
    End Sub

    Public Sub SaveToFile(ByVal sPath As String, ByVal encoding As System.Text.Encoding)
        Dim SW As New System.IO.StreamWriter(sPath, False, encoding)
        SW.Write(Me.ToXML)
        SW.Close()
        SW = Nothing
    End Sub

    Public Shared Function LoadFromFile(ByVal sPath As String) As SceneGraph
       
        If System.IO.File.Exists(sPath) = False Then
            Throw New Exception(sPath & " does not exist or cannot be accessed. - SceneGraph.LoadFromFile")
        End If

        ' ReadWrite sharing lets a file that is still open elsewhere be read.
        Dim FS As New System.IO.FileStream(sPath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)

        Dim ResultObject As SceneGraph
        Dim SR As New System.IO.StreamReader(FS, True)
        Try
            ResultObject = oSerialize.Deserialize(sr)
        Finally
            sr.Close()
            FS.Close()
        End Try
        FS = Nothing
        SR = Nothing
        Return ResultObject

    End Function

    Public Shared Function LoadFromXML(ByVal sXML As String) As SceneGraph
        Dim ResultObject As SceneGraph
        Dim SR As New System.IO.StringReader(sxml)
        ResultObject = oSerialize.Deserialize(sr)
        Return ResultObject

    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' The XML round trip gives a deep copy: the node array and every node in it are new
        ' objects.
        Return SceneGraph.LoadFromXML(Me.ToXML)
    End Function
End Class

Public Class SceneGraphSceneNode

    ''' <summary>
    ''' Empty string rather than Nothing, so a new node still writes a FileName element.
    ''' </summary>
    Private fileNameField As String = ""

    ''' <summary>
    ''' A new node defaults to a 1 by 1 size at position 0,0 with ZOrder 1.
    ''' </summary>
    Private heightField As Double = 1

    Private widthField As Double = 1

    Private xField As Double = 0

    Private yField As Double = 0

    Private zOrderField As Integer = 1


    ''' <summary>
    ''' These public fields are serialized as elements like the properties, but nothing here ties
    ''' them to Width, Height or the graph's AspectRatio.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute()> Public ActualWidth As Double = 0
    <System.Xml.Serialization.XmlElementAttribute()> Public ActualHeight As Double = 0
    <System.Xml.Serialization.XmlElementAttribute()> Public AspectRatio As Double = 1.3333333333333333
    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor to create each node while reading.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    <System.Xml.Serialization.XmlElementAttribute()> _
    Public Property FileName() As String
        Get
            Return Me.fileNameField
        End Get
        Set(ByVal value As String)
            Me.fileNameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute()> _
    Public Property Height() As Double
        Get
            Return Me.heightField
        End Get
        Set(ByVal value As Double)
            Me.heightField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute()> _
    Public Property Width() As Double
        Get
            Return Me.widthField
        End Get
        Set(ByVal value As Double)
            Me.widthField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute()> _
    Public Property x() As Double
        Get
            Return Me.xField
        End Get
        Set(ByVal value As Double)
            Me.xField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute()> _
    Public Property y() As Double
        Get
            Return Me.yField
        End Get
        Set(ByVal value As Double)
            Me.yField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute()> _
    Public Property ZOrder() As Integer
        Get
            Return Me.zOrderField
        End Get
        Set(ByVal value As Integer)
            Me.zOrderField = value
        End Set
    End Property
End Class
