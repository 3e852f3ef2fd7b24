' Describes one run of text on a page: its string, its bounding edges in points and the position
' of each glyph, plus font and layout details kept only in memory. Only the text, the four edges
' and the glyph position string reach the XML. GlyphPositions must be condensed by
' UpdateGlyphPositionsString before serializing, or the glyph layout is lost.
Imports System
Imports System.Collections.Generic
Imports System.Xml.Serialization
Imports System.Drawing

Public Class TextRunInfo

    <XmlIgnore>
    Public FontName As String = "" ' Font name

    <XmlIgnore>
    Public FontSize As Double = 0   ' Font size in points
    <XmlIgnore>
    Public ScaledFontSize As Double = 0

    <XmlAttribute("T")>
    Public Text As String = ""

    <XmlAttribute("l")>
    Public Left As Double = 0       ' Left coordinate (points)

    <XmlAttribute("t")>
    Public Top As Double = 0       ' Top coordinate (points)
    <XmlAttribute("r")>
    Public Right As Double = 0      ' Right coordinate (points)
    <XmlAttribute("b")>
    Public Bottom As Double = 0     ' Bottom coordinate (points)


    ''' <summary>
    ''' This is not refreshed by itself and keeps its old value until UpdateGlyphPositionsString
    ''' runs again.
    ''' </summary>
    <XmlAttribute("gtp")>
    Public GlyphPositionString As String = ""

    <XmlIgnore>
    Public IsSeparetedBySpace As Boolean = False
    <XmlIgnore>
    Public Orientation As Int32 = 0
    <XmlIgnore>
    Public CharSpace As Double = 0
    <XmlIgnore>
    Public IsSeparetedByPosition As Boolean = False
    <XmlIgnore>
    Public GlyphPositions As New System.Collections.Generic.List(Of Drawing.PointF)

    <XmlIgnore>
    Public ReadOnly Property Width As Double
        Get
            Return Math.Abs(Right - Left)
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property Height As Double
        Get
            Return Math.Abs(Top - Bottom)
        End Get
    End Property
    Public Sub UpdateGlyphPositionsString()
        ' It is cleared first, so an empty GlyphPositions yields an empty string.
        GlyphPositionString = ""
        Dim nPercent As Int32 = 0
        ' A run at least nine tenths as wide as it is tall is measured along X from Left. Narrower
        ' runs, such as vertical text, are measured along Y from Top. For example, Left 100, Right
        ' 150 and glyph X 125 give CInt(25 / 50 * 100) = 50. CInt rounds halves to even.
        If Width >= Height * 0.9 Then
            For i As Int32 = 0 To GlyphPositions.Count - 1
                nPercent = CInt(((GlyphPositions(i).X - Left) / Width) * 100)
                ' Commas go only between values, so three glyphs give "0,33,67".
                If i < GlyphPositions.Count - 1 Then
                    GlyphPositionString &= nPercent.ToString & ","
                Else
                    GlyphPositionString &= nPercent.ToString
                End If
            Next
        Else
            For i As Int32 = 0 To GlyphPositions.Count - 1
                nPercent = CInt(((GlyphPositions(i).Y - Top) / Height) * 100)
                If i < GlyphPositions.Count - 1 Then
                    GlyphPositionString &= nPercent.ToString & ","
                Else
                    GlyphPositionString &= nPercent.ToString
                End If
            Next
        End If
    End Sub
    Public Sub SetRect(rect As Rectangle)
        Left = rect.Left
        Top = rect.Top
        Right = rect.Right
        Bottom = rect.Bottom
    End Sub
    ''' <summary>
    ''' pt2 is converted to a Size, so its X and Y become the width and height rather than the
    ''' opposite corner.
    ''' </summary>
    Public Sub SetRect(pt1 As Point, pt2 As Point)
        SetRect(New Rectangle(pt1, CType(pt2, Size)))
    End Sub
    ''' <summary>
    ''' Width and height are Right - Left and Bottom - Top, each rounded by CInt. They are positive
    ''' only when Right &gt; Left and Bottom &gt; Top, as in top-down coordinates.
    ''' </summary>
    Public Function GetRect() As Rectangle
        Return New Rectangle(CInt(Left), CInt(Top), CInt(Right - Left), CInt(Bottom - Top))
    End Function




End Class
