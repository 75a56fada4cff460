' Loads a plain text file into a rich text box, turns lines that start with dots into numbered
' headings, gives those headings their own font and color, and saves the result as RTF. Opening a
' file fills strBigFont with the rewritten heading texts. strongFontSet then finds each of those
' texts in the box and restyles it. The font menu items ask the start module for a new font and
' then run the styling again. strongFont and strongColor are public so the start module can set
' them before the form is shown.
Imports System.IO
Imports System.Xml.Serialization

Public Class WZ2RTF

    ''' <summary>
    ''' Path of the last opened text file. The save dialog takes its folder and base name from it.
    ''' </summary>
    Private strFileName As String
    ''' <summary>
    ''' Heading texts from the last open. Slot 0 holds the single-dot title: a later title
    ''' overwrites it, and it stays Nothing if there is none. Slots 1 and up hold the numbered
    ''' headings in file order.
    ''' </summary>
    Private strBigFont(0) As String
    Public strongFont As New Font("MS UI Gothic", 18, FontStyle.Bold)
    Public strongColor As New System.Drawing.Color

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '初期化が InitializeComponent() 呼び出しの後で必要な場所に
        '初期化コードを追加してください。

    End Sub

    ''' <summary>
    ''' Reads the chosen file line by line with the system default encoding and builds the box text.
    ''' A line counts as a heading only when it starts with a dot and is longer than two characters.
    ''' Level 0 loses its dot and becomes the title. Deeper levels are prefixed with a number built
    ''' from one counter per level.
    ''' </summary>
    Private Sub wzTextOpen()
        Dim myStream As FileStream
        Dim oFileDialog As New OpenFileDialog()
        Dim strHeadingNumber As String
        Dim intHeadingCount(0) As Integer
        Dim intLoopNum As Integer
        Dim intHeadingLevel As Integer
        Dim strSearchLetter As String = "."
        Dim i As Integer

        intHeadingLevel = 0
        oFileDialog.InitialDirectory = "c:\"
        oFileDialog.Filter = "txt files (*.txt)|*.txt"
        oFileDialog.FilterIndex = 2
        oFileDialog.RestoreDirectory = True

        If oFileDialog.ShowDialog() = DialogResult.OK Then

            ReDim strBigFont(0)
            myStream = oFileDialog.OpenFile()

            strFileName = myStream.Name
            With FileViewRichTextbox
                ' The box stays hidden while the lines are appended and restyled. It is shown
                ' again at the end.
                .Visible = False
            End With
            Me.Text = myStream.Name & "     -" & Me.Name

            If Not (myStream Is Nothing) Then
                Dim myReader As New StreamReader(myStream.Name, System.Text.Encoding.Default)
                Dim strTempReader As String

                FileViewRichTextbox.Clear()

                Do While (myReader.Peek <> -1)
                    strTempReader = myReader.ReadLine()
                    intHeadingLevel = 1
                    ' InStr returns the 1-based position of the first dot, so this test asks
                    ' whether the line begins with a dot. Here intHeadingLevel is briefly used as
                    ' a character position.
                    If (InStr(strTempReader, strSearchLetter, CompareMethod.Text) = intHeadingLevel And Len(strTempReader) > 2) Then
                        While intHeadingLevel <= Len(strTempReader) AndAlso GetChar(strTempReader, intHeadingLevel) = strSearchLetter
                            intHeadingLevel = intHeadingLevel + 1
                        End While
                        ' The loop stops at the first non-dot position. For "...Foo" it stops at
                        ' 4, so the level becomes 2: one less than the number of dots.
                        intHeadingLevel = intHeadingLevel - 2
                        ' Resizing the array to the current level keeps the lower counters. When
                        ' the level falls, the deeper counters are dropped, so those levels count
                        ' from 1 again at their next heading.
                        ReDim Preserve intHeadingCount(intHeadingLevel)
                        intHeadingCount(intHeadingLevel) = intHeadingCount(intHeadingLevel) + 1
                        If intHeadingLevel > 0 Then
                            strHeadingNumber = ""
                            ' Joins counters 1 to level with hyphens. With counts 3 and 1,
                            ' "...Foo" gives "3-1.", and then "3-1.Foo" once its three dots are
                            ' removed. A skipped level shows up as 0, as in "1-0-1.".
                            For intLoopNum = 1 To intHeadingLevel
                                strHeadingNumber = strHeadingNumber & intHeadingCount(intLoopNum).ToString & "-"
                            Next
                            strHeadingNumber = (strHeadingNumber.Remove(strHeadingNumber.Length - 1, 1)) & "."
                            strTempReader = strHeadingNumber & strTempReader.Remove(0, intHeadingLevel + 1)
                            i = UBound(strBigFont) + 1
                            ReDim Preserve strBigFont(i) '配列を1つ広げる
                            strBigFont(i) = strTempReader
                        ElseIf intHeadingLevel = 0 Then
                            ' A level-0 line had exactly one dot, so only that first character is
                            ' removed.
                            strTempReader = strTempReader.Remove(0, 1)
                            strBigFont(0) = strTempReader
                        End If

                    End If
                    ' Every line, heading or not, is appended with CR LF in its rewritten form, so
                    ' the stored heading texts can be found in the box.
                    FileViewRichTextbox.Text &= strTempReader & vbCr & vbLf
                Loop
                myReader.Close()
                myStream.Close()
            End If
        End If
        ' This also runs when the dialog was cancelled, restyling the current text with the
        ' previous heading list.
        strongFontSet(strBigFont)
        FileViewRichTextbox.Select(0, 0)

        FileViewRichTextbox.Visible = True
        FileViewRichTextbox.Focus()
    End Sub

    ''' <summary>
    ''' Applies strongFont and strongColor to each stored heading that is found in the box text.
    ''' Nothing is styled unless at least one numbered heading exists. A slot holding Nothing, such
    ''' as a missing title, is skipped.
    ''' </summary>
    Private Sub strongFontSet(ByVal BigFont() As String)
        Dim i As Integer
        Dim intStart As Integer
        intStart = 0
        If (UBound(BigFont) > 0) Then
            For i = 0 To UBound(BigFont)
                If Not IsNothing(BigFont(i)) Then
                    ' The search resumes after the previous numbered match, so a repeated heading
                    ' text matches its next occurrence rather than the first one.
                    intStart = FileViewRichTextbox.Text.IndexOf(BigFont(i), intStart)
                    If intStart <> -1 Then
                        FileViewRichTextbox.Select(intStart, Len(BigFont(i)))
                        FileViewRichTextbox.SelectionFont = strongFont
                        FileViewRichTextbox.SelectionColor = strongColor
                    End If
                    ' Slot 0 may stand after the numbered headings, so their search starts at the top.
                    If i = 0 Then intStart = 0 Else intStart = intStart + Len(BigFont(i))
                End If
            Next
        End If
    End Sub

    Private Sub rtfTextSave()
        Dim oFileDialog As New SaveFileDialog()

        ' An empty box is refused with a message, and no dialog is shown.
        If FileViewRichTextbox.TextLength < 1 Then
            MsgBox("ファイルが空なので保存してあげません。")
            Exit Sub
        End If

        oFileDialog.InitialDirectory = System.IO.Path.GetDirectoryName(strFileName)
        oFileDialog.FileName = System.IO.Path.GetFileNameWithoutExtension(strFileName)
        oFileDialog.Filter = "RTF files(*.rtf)|*.rtf"
        oFileDialog.FilterIndex = 1

        If oFileDialog.ShowDialog() = DialogResult.OK Then
            Me.Text = oFileDialog.FileName & "     -" & Me.Name
            ' Saving as RichText keeps the heading fonts and colors applied by strongFontSet.
            FileViewRichTextbox.SaveFile(oFileDialog.FileName, RichTextBoxStreamType.RichText)
        End If
    End Sub

    '************************************
    'メニューなどのクリックイベント
    '************************************
    Private Sub fileOpenMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles fileOpenMenuItem.Click
        wzTextOpen()
    End Sub

    Private Sub appEndMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles appEndMenuItem.Click
        Me.Close()
    End Sub

    Private Sub fileSaveMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles fileSaveMenuItem.Click
        rtfTextSave()
    End Sub

    Private Sub defaultFontMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles defaultFontMenuItem.Click
        '地の文のフォント
        If start.DefaultFontSet() = True Then
            ' DefaultFontSet returns True only when the dialog was confirmed. The settings are
            ' then saved, and the headings are restyled because the base font has just been set on
            ' the whole box.
            start.SettingSave()
            FileViewRichTextbox.Visible = False
            strongFontSet(strBigFont)
            FileViewRichTextbox.Select(0, 0)
            FileViewRichTextbox.Visible = True
            FileViewRichTextbox.Focus()
        End If
    End Sub

    Private Sub strongFontMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles strongFontMenuItem.Click
        '章立て
        If start.StrongFontSet() = True Then
            ' After a confirmed heading font change, the settings are saved and the stored
            ' headings are restyled with the new strongFont and strongColor.
            start.SettingSave()
            FileViewRichTextbox.Visible = False
            strongFontSet(strBigFont)
            FileViewRichTextbox.Select(0, 0)
            FileViewRichTextbox.Visible = True
            FileViewRichTextbox.Focus()
        End If
    End Sub

End Class
