''' <summary>
''' The jobs of wz2txt, run the way a user runs them: start.Main() shows the window while a timer
''' clicks the menus, answers the dialogs and ends with ファイル > 終了. The tests share start's form
''' and settings, so they stay in this one class and run one after another on one thread.
''' </summary>
Public Class JobTests
    ''' <summary>
    ''' One fixed temporary file that every open and save test overwrites, so each test writes the
    ''' lines it needs before opening it.
    ''' </summary>
    Private ReadOnly textPath As String = Path.Combine(Path.GetTempPath(), "wz2txt-test.txt")
    ' Main puts the settings file beside its calling assembly, which is this one.
    Private ReadOnly settingsPath As String = Path.Combine(Path.GetDirectoryName(GetType(JobTests).Assembly.Location), "FontSetteing.xml")
    ''' <summary>
    ''' Read once when the test instance is built, so every assertion here reads the RichTextBox
    ''' that start's form held at that moment.
    ''' </summary>
    Private ReadOnly box As RichTextBox = start.frmMain.FileViewRichTextbox
    ''' <summary>
    ''' Every answering timer that Answer has started. RunMain stops them all after the steps, so a
    ''' timer whose dialog never appeared cannot act during Exit.
    ''' </summary>
    Private ReadOnly answers As New List(Of Timer)
    ''' <summary>
    ''' Timer handlers run inside Main's message loop, where a thrown exception would not reach the
    ''' test. They store it here, and RunMain throws it once Main has returned.
    ''' </summary>
    Private failure As Exception
    Private offered As String
    Private message As String

    ''' <summary>
    ''' Runs Main with steps inside its message loop, then File > Exit, and tells whether Exit closed
    ''' the window. A dialog left open for 20 seconds fails the test instead of hanging the run.
    ''' </summary>
    Private Function RunMain(steps As Action) As Boolean
        ' Set inside the driver's tick and read only after Main has returned.
        Dim closed As Boolean
        ' Main blocks until the window closes, so the steps run from this timer's first tick
        ' inside Main's own loop.
        Dim driver As New Timer With {.Interval = 100}
        Dim watchdog As New Timer With {.Interval = 20000}
        AddHandler driver.Tick,
            Sub()
                ' Stopped first because a step that opens a modal dialog pumps messages, and this
                ' timer would otherwise tick again and rerun the steps from within that dialog.
                driver.Stop()
                Try
                    steps()
                Catch ex As Exception
                    failure = ex
                End Try
                answers.ForEach(Sub(t) t.Stop())
                ' The third item of the first menu, which is File > Exit.
                MenuClick(0, 2)
                ' If Exit hid the window, closed is True. Otherwise the window is closed here
                ' anyway so that Main returns, and RunMain reports False.
                closed = Not start.frmMain.Visible
                If Not closed Then start.frmMain.Close()
            End Sub
        AddHandler watchdog.Tick,
            Sub()
                failure = New TimeoutException("a dialog was left open")
                ' Newest forms close first, so dialogs close before the windows that own them. The
                ' list is copied because closing a form changes OpenForms while it is being
                ' walked.
                For Each f In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                    f.Close()
                Next
            End Sub
        driver.Start()
        watchdog.Start()
        start.Main()
        watchdog.Stop()
        ' A timeout from the watchdog or any exception from the steps or a dialog answer surfaces
        ' here, after the run has ended.
        If failure IsNot Nothing Then Throw failure
        Return closed
    End Function

    ''' <summary>
    ''' Items are found by position: (0,0) is Open, (0,1) is Save, (1,0) is the body font and (1,1)
    ''' is the heading font. A click that shows a modal dialog returns only after the dialog closes,
    ''' so Answer must be started before the click.
    ''' </summary>
    Private Sub MenuClick(menu As Integer, item As Integer)
        start.frmMain.Menu.MenuItems(menu).MenuItems(item).PerformClick()
    End Sub

    ''' <summary>
    ''' Started before a click that shows a dialog: once a form of the kind (Mono's DialogForm, or the
    ''' MessageBoxForm of MsgBox) is open, fill answers it.
    ''' </summary>
    Private Sub Answer(kind As String, fill As Action(Of Form))
        Dim t As New Timer With {.Interval = 100}
        answers.Add(t)
        AddHandler t.Tick,
            Sub()
                ' Forms are matched by the exact name of their runtime type. The newest matching
                ' form wins, so an answer goes to the most recently opened dialog.
                Dim f = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(o) o.GetType().Name = kind)
                If f Is Nothing Then Return
                ' Stopped before fill runs, so a dialog is answered only once, even if fill pumps
                ' messages.
                t.Stop()
                Try
                    fill(f)
                Catch ex As Exception
                    failure = ex
                    ' Closing the dialog lets the waiting click return now instead of waiting for
                    ' the watchdog.
                    f.Close()
                End Try
            End Sub
        t.Start()
    End Sub

    Private Sub Press(f As Form, caption As String)
        ' If no button has this caption, First throws. Inside Answer that exception becomes the
        ' test's failure.
        f.Controls.OfType(Of Button)().First(Function(b) b.Text = caption).PerformClick()
    End Sub

    ''' <summary>Notes the text of MsgBox's box and closes it.</summary>
    Private Sub ReadMessage(f As Form)
        ' MsgBox shows no public text, so the caption is read through reflection from the
        ' non-public field msgbox_text.
        message = CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
        Press(f, "OK")
    End Sub

    ''' <summary>
    ''' Fills Mono's file dialog, noting the folder and name it offers. It enters the folder first, so
    ''' that a dialog opened on a folder that is gone moves off it, and then the file.
    ''' </summary>
    Private Function ChooseFile(file As String) As Action(Of Form)
        Return Sub(f)
                   ' The name box is the one whose type is exactly ComboBox and whose text is not
                   ' a filter such as "Text (*.txt)".
                   Dim name = f.Controls.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("(*."))
                   Dim accept = f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save")
                   ' Captured before anything is typed. For example,
                   ' SaveWritesRtfWhereTheDialogOffers expects the temp folder's own name, then
                   ' "/wz2txt-test".
                   offered = f.Controls.OfType(Of ComboBox)().First(Function(c) c.GetType().Name = "DirComboBox").Text & "/" & name.Text
                   name.Text = Path.GetDirectoryName(file)
                   ' Accepting a folder path moves the dialog into that folder instead of closing
                   ' it.
                   accept.PerformClick()
                   name.Text = file
                   accept.PerformClick()
               End Sub
    End Function

    Private Function ChooseFont(name As String, style As String, size As String, colour As String) As Action(Of Form)
        Return Sub(f)
                   ' Each list box gets whichever of the name, style or size it contains, so the
                   ' order of the lists does not matter.
                   For Each list In f.Controls.OfType(Of ListBox)()
                       For Each choice In {name, style, size}
                           If list.Items.Contains(choice) Then list.SelectedItem = choice
                       Next
                   Next
                   Dim colours = f.Controls.OfType(Of GroupBox)().First(Function(g) g.Text = "Effects").Controls.OfType(Of ComboBox)().First()
                   ' The colour is found by its display text among the combo's items in the
                   ' Effects group.
                   colours.SelectedIndex = colours.Items.Cast(Of Object)().ToList().FindIndex(Function(c) c.ToString() = colour)
                   Press(f, "OK")
               End Sub
    End Function

    Private Sub OpenText(ParamArray lines() As String)
        ' Lines are joined with LF only, and no newline follows the last line.
        File.WriteAllText(textPath, String.Join(vbLf, lines))
        Answer("DialogForm", ChooseFile(textPath))
        MenuClick(0, 0)
    End Sub

    Private Function FontAt(text As String) As Font
        ' Selects the first character of the first match, so the returned font is that character's
        ' font. The selection stays, and the heading-font test later reads its colour.
        box.Select(box.Text.IndexOf(text), 1)
        Return box.SelectionFont
    End Function

    ' Without a settings file, headings are also twice the body size.
    <Fact>
    Public Sub StartWithoutSettingsTakesTheFormFontInBlack()
        ' Deleted so that Main starts from its built-in defaults.
        File.Delete(settingsPath)
        Dim shown As Boolean
        RunMain(Sub() shown = start.frmMain.Visible)
        Assert.True(shown)
        Assert.Equal(start.frmMain.Font.Name, box.Font.Name)
        Assert.Equal(start.frmMain.Font.Name, start.frmMain.strongFont.Name)
        ' Only whole points are compared, because both sizes are rounded by CInt.
        Assert.Equal(CInt(start.frmMain.Font.SizeInPoints), CInt(box.Font.Size))
        Assert.Equal(box.Font.Size * 2, start.frmMain.strongFont.Size)
        Assert.Equal(Color.Black, box.ForeColor)
        Assert.Equal(Color.Black, start.frmMain.strongColor)
    End Sub

    ' Counters restart under a shallower heading, ".." stays plain, and the last single-dot
    ' heading stands after the numbered ones.
    <Fact>
    Public Sub OpenNumbersTheHeadingsAndSetsThemInTheHeadingFont()
        File.Delete(settingsPath)
        RunMain(Sub() OpenText(".Title", "..A", "body", "...B", "..C", "...D", "..", ".End"))
        ' Traced: ".Title" loses its dot, "..A" becomes 1.A, "...B" becomes 1-1.B, "..C" becomes
        ' 2.C with the deeper counter reset, "...D" becomes 2-1.D, ".." stays as it is, and ".End"
        ' becomes End. Every line ends with CRLF, hence the trailing "|".
        Assert.Equal("Title|1.A|body|1-1.B|2.C|2-1.D|..|End|", box.Text.Replace(vbCrLf, "|"))
        ' After opening, the window title starts with the opened file's path.
        Assert.StartsWith(textPath, start.frmMain.Text)
        Assert.Equal(start.frmMain.strongFont.Size, FontAt("End").Size)
        Assert.Equal(start.frmMain.strongFont.Size, FontAt("1.A").Size)
        Assert.Equal(start.frmMain.strongFont.Size, FontAt("2-1.D").Size)
        Assert.Equal(box.Font.Size, FontAt("body").Size)
        Assert.Equal(box.Font.Size, FontAt("..").Size)
    End Sub

    <Fact>
    Public Sub OnlySingleDotHeadingsAreLeftUnstyled()
        File.Delete(settingsPath)
        ' Unlike ".End" in the previous test, a lone single-dot heading with no numbered heading
        ' before it keeps the body size.
        RunMain(Sub() OpenText(".Only", "body"))
        Assert.Equal("Only|body|", box.Text.Replace(vbCrLf, "|"))
        Assert.Equal(box.Font.Size, FontAt("Only").Size)
    End Sub

    <Fact>
    Public Sub SaveWritesRtfWhereTheDialogOffers()
        File.Delete(settingsPath)
        Dim rtfPath = Path.ChangeExtension(textPath, ".rtf")
        File.Delete(rtfPath)
        RunMain(Sub()
                    OpenText("..A", "body")
                    Answer("DialogForm", ChooseFile(rtfPath))
                    MenuClick(0, 1)
                End Sub)
        ' The save dialog opens in the text file's folder and offers the text file's name without
        ' its extension.
        Assert.Equal(Path.GetFileName(Path.GetDirectoryName(textPath)) & "/wz2txt-test", offered)
        Assert.StartsWith(rtfPath, start.frmMain.Text)
        Dim rtf = File.ReadAllText(rtfPath)
        Assert.StartsWith("{\rtf", rtf)
        Assert.Contains("1.A", rtf)
        ' RTF gives font sizes in half-points, so a 20-point heading appears as \fs40.
        Assert.Contains("\fs" & CInt(start.frmMain.strongFont.Size * 2), rtf)
    End Sub

    <Fact>
    Public Sub EmptyBoxIsNotSaved()
        RunMain(Sub()
                    ' With the box emptied, Save shows a message instead of a file dialog.
                    box.Clear()
                    Answer("MessageBoxForm", AddressOf ReadMessage)
                    MenuClick(0, 1)
                End Sub)
        Assert.Equal("ファイルが空なので保存してあげません。", message)
    End Sub

    <Fact>
    Public Sub ExitClosesTheWindowAndMainReturns()
        ' With no steps, this passes only if File > Exit itself hides the window.
        Assert.True(RunMain(Sub()
                            End Sub))
    End Sub

    <Fact>
    Public Sub BodyFontIsStoredWrittenAndApplied()
        File.Delete(settingsPath)
        RunMain(Sub()
                    OpenText("..A", "body")
                    Answer("DialogForm", ChooseFont("IPAGothic", "Bold", "12", "Olive"))
                    MenuClick(1, 0)
                End Sub)
        Assert.Equal(New Font("IPAGothic", 12, FontStyle.Bold), box.Font)
        Assert.Equal(Color.Olive, box.ForeColor)
        ' Changing the body font leaves headings at the heading size.
        Assert.Equal(start.frmMain.strongFont.Size, FontAt("1.A").Size)
        Assert.Contains("<defaultFontColorName>Olive</defaultFontColorName>", File.ReadAllText(settingsPath))
    End Sub

    <Fact>
    Public Sub HeadingFontIsStoredWrittenAndApplied()
        File.Delete(settingsPath)
        RunMain(Sub()
                    OpenText("..A", "body")
                    Answer("DialogForm", ChooseFont("IPAGothic", "Italic", "20", "Red"))
                    MenuClick(1, 1)
                End Sub)
        Assert.Equal(New Font("IPAGothic", 20, FontStyle.Italic), FontAt("1.A"))
        ' Compared as ARGB because Color equality also compares names, and the selection's colour
        ' need not be the named Red.
        Assert.Equal(Color.Red.ToArgb(), box.SelectionColor.ToArgb())
        Assert.Contains("<strongFontColorName>Red</strongFontColorName>", File.ReadAllText(settingsPath))
    End Sub

    <Fact>
    Public Sub CancelledFontDialogsChangeNothing()
        File.Delete(settingsPath)
        Dim bodyFont As Font = Nothing
        Dim headingFont As Font = Nothing
        RunMain(Sub()
                    bodyFont = box.Font
                    headingFont = start.frmMain.strongFont
                    ' Each answer handles one dialog. The second answer starts only after the
                    ' first click has returned.
                    Answer("DialogForm", Sub(f) Press(f, "Cancel"))
                    MenuClick(1, 0)
                    Answer("DialogForm", Sub(f) Press(f, "Cancel"))
                    MenuClick(1, 1)
                End Sub)
        ' Same checks object identity, so even an equal font that had been rebuilt would fail.
        Assert.Same(bodyFont, box.Font)
        Assert.Same(headingFont, start.frmMain.strongFont)
        ' Cancelling both dialogs writes no settings file.
        Assert.False(File.Exists(settingsPath))
    End Sub

    <Fact>
    Public Sub NextStartReadsTheWrittenSettings()
        File.Delete(settingsPath)
        RunMain(Sub()
                    Answer("DialogForm", ChooseFont("IPAGothic", "Bold", "12", "Olive"))
                    MenuClick(1, 0)
                    Answer("DialogForm", ChooseFont("IPAGothic", "Italic", "20", "Red"))
                    MenuClick(1, 1)
                End Sub)
        ' As in a new process, nothing of the first run is left in memory.
        start.clsFontSetteing.initialize(start.frmMain.Font, 8)
        ' This run has no steps: it only starts, loads the file the first run wrote and exits.
        RunMain(Sub()
                End Sub)
        Assert.Equal(New Font("IPAGothic", 12, FontStyle.Bold), box.Font)
        Assert.Equal(Color.Olive, box.ForeColor)
        Assert.Equal(New Font("IPAGothic", 20, FontStyle.Italic), start.frmMain.strongFont)
        Assert.Equal(Color.Red, start.frmMain.strongColor)
    End Sub

    <Fact>
    Public Sub InfomationShowsTheStoredFonts()
        start.clsFontSetteing.initialize(New Font("IPAGothic", 10), 10)
        ' No RunMain here, because the message box runs its own modal loop, in which the answering
        ' timer ticks.
        Answer("MessageBoxForm", AddressOf ReadMessage)
        start.clsFontSetteing.infomation()
        Assert.Equal("IPAGothic:10" & vbLf & vbCr & "IPAGothic:20", message)
    End Sub

    <Fact>
    Public Sub StyleTextIsReadBackAsFlags()
        ' Style text is in the "Bold, Underline" form and is read back as combined FontStyle
        ' flags.
        Dim settings As New fontSetteingClass With {.defaultFontStyle = "Bold, Underline", .strongFontStyle = "Italic, Strikeout"}
        Assert.Equal(FontStyle.Bold Or FontStyle.Underline, settings.defaultFontStyleGet())
        Assert.Equal(FontStyle.Italic Or FontStyle.Strikeout, settings.strongFontStyleGet())
        ' Text that is not a style name, and Nothing, both fall back to Regular.
        settings.defaultFontStyle = "B"
        settings.strongFontStyle = Nothing
        Assert.Equal(FontStyle.Regular, settings.defaultFontStyleGet())
        Assert.Equal(FontStyle.Regular, settings.strongFontStyleGet())
    End Sub

    <Fact>
    Public Sub ColourNameIsCutOutOfTheColourText()
        Dim settings As New fontSetteingClass
        ' Color.ToString gives text such as "Color [Red]", and the set methods keep only the name
        ' inside the brackets.
        settings.defaultSet(New Font("IPAGothic", 10), Color.Red.ToString())
        settings.strongSet(New Font("IPAGothic", 20), Color.Navy.ToString())
        Assert.Equal("Red", settings.defaultFontColorName)
        Assert.Equal("Navy", settings.strongFontColorName)
    End Sub
End Class
