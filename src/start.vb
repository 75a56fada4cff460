' Starts the program. It finds the settings XML beside the executable, loads it or seeds defaults
' from the form's font, applies the body and heading fonts to the form, and shows the form
' modally. The form's font menu items call DefaultFontSet or StrongFontSet, and SettingSave when
' those return True. clsFontSetteing is the state shared by the dialogs and the XML file.
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Serialization

Module start
    ''' <summary>
    ''' Settings shared by the whole program. SetteingLoad replaces this instance with the one read
    ''' from the file.
    ''' </summary>
    Public clsFontSetteing As New fontSetteingClass
    Public frmMain As New WZ2RTF
    Dim strSettingFile As String

    Sub Main()
        ' The settings file is named FontSetteing.xml and sits in the folder of the running
        ' assembly.
        strSettingFile = Assembly.GetCallingAssembly.Location
        strSettingFile = Path.GetDirectoryName(strSettingFile) + "\FontSetteing.xml"

        If File.Exists(strSettingFile) = True Then
            SetteingLoad()
        Else
            ' Without a settings file, both fonts start from the form's own font.
            clsFontSetteing.initialize(frmMain.Font, frmMain.Font.SizeInPoints)
        End If

        frmMain.FileViewRichTextbox.Font = New Font(clsFontSetteing.defaultFontName, clsFontSetteing.defaultFontSize, clsFontSetteing.defaultFontStyleGet())
        frmMain.FileViewRichTextbox.ForeColor = Color.FromName(clsFontSetteing.defaultFontColorName)
        frmMain.strongFont = New Font(clsFontSetteing.strongFontName, clsFontSetteing.strongFontSize, clsFontSetteing.strongFontStyleGet())
        frmMain.strongColor = Color.FromName(clsFontSetteing.strongFontColorName)

        ' Main returns, and the program ends, once the form is closed.
        frmMain.ShowDialog()

    End Sub

    Public Sub SettingSave()
        Dim serializer As New XmlSerializer(GetType(fontSetteingClass))
        ' FileMode.Create overwrites any existing settings file, so a shorter document leaves no
        ' old content behind.
        Dim fs As New FileStream(strSettingFile, FileMode.Create)
        serializer.Serialize(fs, clsFontSetteing)
        fs.Close()
    End Sub


    Public Sub SetteingLoad()
        Dim serializer As New XmlSerializer(GetType(fontSetteingClass))
        Using fs As New FileStream(strSettingFile, FileMode.Open)
            clsFontSetteing = CType(serializer.Deserialize(fs), fontSetteingClass)
        End Using
    End Sub

    Public Function DefaultFontSet() As Boolean
        Dim fntSetteing As New FontDialog
        ' The dialog opens with the current body font and color.
        fntSetteing.Font = New Font(clsFontSetteing.defaultFontName, clsFontSetteing.defaultFontSize, clsFontSetteing.defaultFontStyleGet())
        fntSetteing.Color = Color.FromName(clsFontSetteing.defaultFontColorName)

        fntSetteing.FontMustExist = True
        fntSetteing.AllowVerticalFonts = False
        fntSetteing.ShowColor = True
        fntSetteing.ShowEffects = True

        ' Any result other than Cancel counts as confirmed. The choice is stored and applied to
        ' the box at once.
        If fntSetteing.ShowDialog() <> DialogResult.Cancel Then
            clsFontSetteing.defaultSet(fntSetteing.Font, fntSetteing.Color.ToString())
            frmMain.FileViewRichTextbox.Font = fntSetteing.Font
            frmMain.FileViewRichTextbox.ForeColor = fntSetteing.Color

            Return True
        Else
            Return False
        End If
    End Function

    Public Function StrongFontSet() As Boolean
        Dim fntSetteing As New FontDialog
        fntSetteing.Font = New Font(clsFontSetteing.strongFontName, clsFontSetteing.strongFontSize, clsFontSetteing.strongFontStyleGet())
        fntSetteing.Color = Color.FromName(clsFontSetteing.strongFontColorName)

        fntSetteing.FontMustExist = True
        fntSetteing.AllowVerticalFonts = False
        fntSetteing.ShowColor = True
        fntSetteing.ShowEffects = True

        If fntSetteing.ShowDialog() <> DialogResult.Cancel Then
            'フォントの設定をクラスに保存
            clsFontSetteing.strongSet(fntSetteing.Font, fntSetteing.Color.ToString())
            frmMain.strongFont = fntSetteing.Font
            ' The heading color is rebuilt from the stored color name, so the form gets the same
            ' value that is later saved and reloaded.
            frmMain.strongColor = Color.FromName(clsFontSetteing.strongFontColorName)
            Return True
        Else
            Return False
        End If

    End Function


End Module
