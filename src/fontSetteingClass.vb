' Holds the body and heading font settings as plain strings and integers so they can be written to
' and read from XML. It converts them to and from Font objects and color text. The set methods
' take a Font and the text of a Color and store the name, size, color name and style text. The
' style getters rebuild a FontStyle from that text. Option Compare Text makes VB string
' comparisons and InStr ignore case in this file.
Option Compare Text
Imports System.Xml.Serialization

''' <summary>
''' XmlSerializer writes this class to the settings file. Only the public fields are saved.
''' </summary>
Public Class fontSetteingClass
    Public defaultFontName As String
    Public defaultFontSize As Integer
    Public defaultFontColorName As String
    Public defaultFontStyle As String
    Public strongFontName As String
    Public strongFontSize As Integer
    Public strongFontColorName As String
    Public strongFontStyle As String

    ''' <summary>
    ''' Seeds both font sets from one font. The heading size is doubled, so a 9-point form font
    ''' gives 18-point headings, and both colors start as Black.
    ''' </summary>
    Public Sub initialize(ByVal tempFont As Font, ByVal intFontSize As Integer)
        ' The default and heading fonts start with the same name and style.
        defaultFontName = tempFont.Name
        strongFontName = tempFont.Name
        defaultFontSize = intFontSize
        strongFontSize = intFontSize * 2
        defaultFontColorName = "Black"
        strongFontColorName = "Black"
        defaultFontStyle = tempFont.Style.ToString()
        strongFontStyle = tempFont.Style.ToString()
    End Sub

    ''' <summary>
    ''' Shows the name and size of both fonts in a message box.
    ''' </summary>
    Public Sub infomation()
        Dim strCommonFontSet As String
        strCommonFontSet = defaultFontName & ":" & defaultFontSize.ToString() & vbLf & vbCr & strongFontName & ":" & strongFontSize.ToString()
        MsgBox(strCommonFontSet)
    End Sub
    ''' <summary>
    ''' Color.ToString gives text like "Color [Red]". InStr finds "[" at 7, removing seven
    ''' characters leaves "Red]", and dropping the last character leaves "Red", the name later
    ''' passed to Color.FromName.
    ''' </summary>
    Public Sub defaultSet(ByVal tempFont As Font, ByVal tempFontColor As String)
        Dim intStart As Integer
        intStart = InStr(tempFontColor, "[")
        tempFontColor = tempFontColor.Remove(0, intStart)
        tempFontColor = tempFontColor.Remove(tempFontColor.Length - 1, 1)
        defaultFontName = tempFont.Name
        ' SizeInPoints is a Single, so the size is rounded to a whole number when it is stored.
        defaultFontSize = tempFont.SizeInPoints
        defaultFontColorName = tempFontColor
        defaultFontStyle = tempFont.Style.ToString()
    End Sub
    ''' <summary>
    ''' Uses the same color-name parsing as defaultSet but writes the heading fields.
    ''' </summary>
    Public Sub strongSet(ByVal tempFont As Font, ByVal tempFontColor As String)
        Dim intStart As Integer
        intStart = InStr(tempFontColor, "[")
        tempFontColor = tempFontColor.Remove(0, intStart)
        tempFontColor = tempFontColor.Remove(tempFontColor.Length - 1, 1)
        strongFontName = tempFont.Name
        strongFontSize = tempFont.SizeInPoints
        strongFontColorName = tempFontColor
        strongFontStyle = tempFont.Style.ToString()
    End Sub
    Public Function defaultFontStyleGet() As FontStyle
        Dim fontStyleSet As FontStyle
        ' A missing or one-character style falls back to Regular.
        If Not IsNothing(defaultFontStyle) Then
            If defaultFontStyle.Length > 1 Then
                ' The style text comes from FontStyle.ToString, for example "Bold, Italic". Each
                ' style found adds its flag once, and since the flags are distinct bits, the sum
                ' equals Bold Or Italic. "Regular" matches none of them and leaves 0, which is
                ' FontStyle.Regular.
                If defaultFontStyle.IndexOf("Bold") >= 0 Then fontStyleSet = fontStyleSet + FontStyle.Bold
                If defaultFontStyle.IndexOf("Italic") >= 0 Then fontStyleSet = fontStyleSet + FontStyle.Italic
                If defaultFontStyle.IndexOf("Strikeout") >= 0 Then fontStyleSet = fontStyleSet + FontStyle.Strikeout
                If defaultFontStyle.IndexOf("Underline") >= 0 Then fontStyleSet = fontStyleSet + FontStyle.Underline
            Else
                fontStyleSet = FontStyle.Regular
            End If
        Else
            fontStyleSet = FontStyle.Regular
        End If

        Return fontStyleSet
    End Function

    ''' <summary>
    ''' Same parsing as defaultFontStyleGet, applied to the heading style text.
    ''' </summary>
    Public Function strongFontStyleGet() As FontStyle
        Dim fontStyleTempSet As FontStyle
        If Not IsNothing(strongFontStyle) Then
            If strongFontStyle.Length > 1 Then
                If strongFontStyle.IndexOf("Bold") >= 0 Then fontStyleTempSet = fontStyleTempSet + FontStyle.Bold
                If strongFontStyle.IndexOf("Italic") >= 0 Then fontStyleTempSet = fontStyleTempSet + FontStyle.Italic
                If strongFontStyle.IndexOf("Strikeout") >= 0 Then fontStyleTempSet = fontStyleTempSet + FontStyle.Strikeout
                If strongFontStyle.IndexOf("Underline") >= 0 Then fontStyleTempSet = fontStyleTempSet + FontStyle.Underline
            Else
                fontStyleTempSet = FontStyle.Regular
            End If
        Else
            fontStyleTempSet = FontStyle.Regular
        End If

        Return fontStyleTempSet
    End Function
End Class
