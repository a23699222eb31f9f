' Shared helpers for the admin program. Most wrap file and folder dialogs that return the chosen
' path, or an empty string when the user cancels (Nothing for archive saves). Others convert
' stored relative file names to and from full paths, and turn calculation variable lists from
' "V1..V3" range form into comma lists and back. Several dialogs pick their start folder from
' AdminViewModel.Instance.Settings, so that instance must be ready before they run. The remaining
' helpers cover process start, registry lookup, command-line splitting, reflection-based property
' access and creating every implementation of an interface. The class has no fields and keeps no
' state of its own.
Imports System.IO

Public Class Utils
    ''' <summary>
    ''' Instantiates a COM object by ProgID through late binding. Any failure, such as an
    ''' unregistered ProgID, is shown in a message box and Nothing is returned, so callers must test
    ''' the result before using it.
    ''' </summary>
    Public Shared Function TryCreateObject(ByVal progID As String) As Object
        Dim result As Object = Nothing

        Try
            result = CreateObject(progID)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Checks only the separator positions of a yyyy-MM-dd HH:mm:ss layout: '-' at indexes 4 and 7,
    ''' ':' at 13 and 16. Digits and index 10 are not checked. The input must have at least 17
    ''' characters, because Substring throws on shorter strings, and it must not be Nothing.
    ''' </summary>
    Public Shared Function DateValid(s As String) As Boolean
        Dim ret As Boolean = True

        If s.Substring(4, 1) <> "-" Then
            ret = False
        ElseIf s.Substring(7, 1) <> "-" Then
            ret = False
        ElseIf s.Substring(13, 1) <> ":" Then
            ret = False
        ElseIf s.Substring(16, 1) <> ":" Then
            ret = False
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Expands a calculation range like "V6..V10" to "V6,V7,V8,V9,V10"
    ''' </summary>
    ''' <returns>Returns the translated calculational formula.</returns>
    ''' <remarks>All ranges are translated regardless of is limits are reversed.</remarks>
    Public Shared Function ExpandCalcRange(ByVal calc As String) As String
        Dim result As String = calc
        ' Matches a range such as V6..V10, with the letter in either case. The two capture groups
        ' hold its ends, so a match has three groups counting the whole match.
        Dim re As New System.Text.RegularExpressions.Regex("(V\d+)\.\.(V\d+)", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Compiled Or System.Text.RegularExpressions.RegexOptions.Singleline)
        Dim m As System.Text.RegularExpressions.Match = re.Match(calc)
        Dim min As String, max As String

        ' NextMatch continues through the original calc string, so every range in the formula is
        ' handled in order of appearance.
        Do While m.Success
            If m.Groups.Count = 3 Then
                min = m.Groups(1).Value
                max = m.Groups(2).Value
                Dim vars As New System.Collections.Generic.List(Of String)
                vars.Add(min)
                ' Adds the numbers strictly between the ends. For V2..V5, n runs from 3 to 4,
                ' giving V2,V3,V4,V5. For reversed ends such as V10..V6 the loop is empty and the
                ' text becomes V10,V6. A number above 32767 overflows Int16 and throws.
                For n As Integer = Convert.ToInt16(min.Substring(1)) + 1 To Convert.ToInt16(max.Substring(1)) - 1
                    vars.Add("V" & n.ToString())
                Next
                vars.Add(max)
                ' Replace changes every copy of this range text in result, so a range written
                ' twice in the formula is expanded for both copies at once.
                result = result.Replace(m.Value, String.Join(",", vars.ToArray()))
            End If
            m = m.NextMatch()
            If m Is Nothing Then Exit Do
        Loop
        Return result
    End Function

    Friend Shared Function PathCombine(ParamArray paths As String()) As String
        Return Path.Combine(paths)
    End Function

    Public Shared Function BrowseForFolder(Optional ShowNewFolderButton As Boolean = True, Optional selectedPath As String = "") As String
        ' Folder picker rooted at the desktop, with no owner window and with selectedPath
        ' preselected.
        Using fbd As New FolderBrowserDialog
            fbd.RootFolder = Environment.SpecialFolder.Desktop
            fbd.ShowNewFolderButton = ShowNewFolderButton
            fbd.SelectedPath = selectedPath
            If fbd.ShowDialog = DialogResult.OK Then
                Return fbd.SelectedPath
            Else
                Return ""
            End If
        End Using
    End Function

    ''' <summary>
    ''' Inverse of ExpandCalcRange: turns variable numbers into V names and folds consecutive runs
    ''' into ranges. Array.Sort reorders the caller's array in place. Example: {5,1,2,3,8} sorts to
    ''' 1,2,3,5,8 and yields "V1..V3,V5,V8". An empty array yields an empty string.
    ''' </summary>
    Public Shared Function SortAndCompress(ByVal vNums() As Integer) As String
        Dim result As String = ""
        Dim min As Integer = 0
        Dim max As Integer = 0
        Dim pending As Integer = 0

        Array.Sort(vNums) 'sort array

        If vNums.Length > 0 Then
            min = vNums(0)
            max = vNums(0)
            ' The loop runs one step past the last element (n = Length) so that the final run is
            ' written out. The n < Length guards keep that extra step from indexing the array.
            For n As Integer = 1 To vNums.Length
                ' Only a difference of exactly 1 extends the run. A duplicate (difference 0)
                ' closes it, so {2,2} gives "V2,V2".
                If n < vNums.Length AndAlso vNums(n) - vNums(n - 1) = 1 Then
                    max = vNums(n)
                    pending += 1
                Else
                    If pending > 0 Then
                        ' Any run of two or more numbers becomes a range, so {4,5} gives V4..V5
                        ' rather than V4,V5.
                        result &= String.Format("V{0}..V{1},", min.ToString, max.ToString)
                    Else
                        result &= String.Format("V{0},", min.ToString)
                    End If
                    pending = 0
                    If n < vNums.Length Then
                        min = vNums(n)
                        max = vNums(n)
                    End If
                End If
            Next
            ' Drops the comma left by the last append.
            result = result.TrimEnd(CChar(","))
        End If

        Return result
    End Function

    ''' <summary>
    ''' Normalizes a calculation to upper case with every space removed, so " v1 + v2 " becomes
    ''' "V1+V2". Null or empty input gives an empty string.
    ''' </summary>
    Public Shared Function FormatCalc(ByVal calc As String) As String
        If Not String.IsNullOrEmpty(calc) Then
            Return calc.ToUpper.Trim().Replace(" ", "")
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Resolves a stored file name to a full path. A rooted name is kept as it is, and a relative
    ''' one is joined to targetpath, so a.QWT with C:\Data gives C:\Data\a.QWT. Null or empty input
    ''' gives an empty string.
    ''' </summary>
    Public Shared Function RealFileName(filename As String, targetpath As String) As String
        If Not String.IsNullOrEmpty(filename) Then
            If Path.IsPathRooted(filename) Then
                Return filename
            Else
                Return Path.Combine(targetpath, filename)
            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Counterpart of RealFileName. A name inside sourcepath, in any letter case, is cut to
    ''' its path relative to sourcepath. For example, C:\Data\a.QWT with C:\Data gives a.QWT.
    ''' </summary>
    Public Shared Function SaveFileName(filename As String, sourcepath As String) As String
        If Not String.IsNullOrEmpty(filename) Then
            ' Trimming and then re-adding one separator makes C:\Data and C:\Data\ behave alike.
            ' It also stops C:\Database\x.QWT from counting as inside C:\Data.
            Dim prefix As String = sourcepath.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
            If filename.StartsWith(prefix, StringComparison.InvariantCultureIgnoreCase) Then
                Return filename.Substring(prefix.Length)
            Else
                Return filename
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Raises the version by 0.0001, so 6.0001 becomes about 6.0002 (Double arithmetic is not
    ''' exact). When the fractional part compares equal to 0.9999, the whole-number part alone is
    ''' returned instead.
    ''' </summary>
    Public Shared Function IncreaseMinor(ByVal version As Double) As Double
        Dim minor As Double = version - Math.Truncate(version)
        If minor = 0.9999 Then
            minor = Math.Truncate(version)
        Else
            minor = version + 0.0001
        End If
        Return minor
    End Function

    Public Shared Function GetSystemDirectory() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.System)
    End Function

    ''' <summary>
    ''' Single-select open dialog limited to .QPT files. It returns the full path, or an empty
    ''' string on cancel.
    ''' </summary>
    Public Shared Function GetPopupFileName(owner As System.Windows.Forms.IWin32Window, Optional initialDirectory As String = "") As String
        Using ofd As New OpenFileDialog
            ofd.Title = "Popup Files"
            ofd.Filter = "Popup Files |*.QPT"
            ofd.InitialDirectory = initialDirectory
            ofd.AutoUpgradeEnabled = True
            ofd.Multiselect = False

            If ofd.ShowDialog(owner) = DialogResult.OK Then
                Return ofd.FileName
            Else
                Return ""
            End If
        End Using
    End Function

    Public Shared Function GetPathPart(ByVal pathFileName As String) As String
        Return Lorvilor.QualityWindow.Models.ModelUtils.GetDirectoryNameOrRoot(pathFileName)
    End Function

    ''' <summary>
    ''' Returns the name portion of a path: C:\Data\a.QWT gives a.QWT, or just a when
    ''' includeExtension is False.
    ''' </summary>
    Public Shared Function GetFilePart(ByVal pathFileName As String, Optional includeExtension As Boolean = True) As String
        If includeExtension Then
            Return Path.GetFileName(pathFileName)
        Else
            Return Path.GetFileNameWithoutExtension(pathFileName)
        End If
    End Function

    ''' <summary>
    ''' Desktop-rooted folder picker owned by the given window. It shows a default caption when no
    ''' description is passed and returns an empty string on cancel.
    ''' </summary>
    Public Shared Function GetFolderPath(owner As System.Windows.Forms.IWin32Window, Optional description As String = "") As String
        Using fbd As New FolderBrowserDialog
            fbd.ShowNewFolderButton = True
            fbd.RootFolder = Environment.SpecialFolder.Desktop

            If String.IsNullOrEmpty(description) Then
                fbd.Description = "Browse for folder"
            Else
                fbd.Description = description
            End If

            If fbd.ShowDialog(owner) = DialogResult.OK Then
                Return fbd.SelectedPath
            End If
        End Using

        Return ""
    End Function

    ''' <summary>
    ''' Tests write access by actually creating a file rather than by reading permissions. A
    ''' read-only attribute on the folder gives False at once.
    ''' </summary>
    Public Shared Function HasWriteAccessToFolder(ByVal folderPath As String) As Boolean
        Try
            If (File.GetAttributes(folderPath) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then

                Return False
            End If

            ' A random name avoids touching any file already in the folder.
            Dim testFile = Path.Combine(folderPath, Path.GetRandomFileName())
            ' DeleteOnClose removes the probe file when the stream is disposed, so nothing is left
            ' behind.
            Using testStream As Stream = File.Create(testFile, 1, FileOptions.DeleteOnClose)

                ' Do nothing
            End Using
            ' A probe that still exists after its close means the deletion did not work, so the
            ' folder is reported as not writable.
            If File.Exists(testFile) Then

                Return False
            End If

            Return True
        Catch ex As Exception

            ' Any failure, such as access denied or a missing folder, counts as no write access.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Save dialog for .QWT application files. It returns the full path, or an empty string on
    ''' cancel.
    ''' </summary>
    Public Shared Function GetSaveFileName(ByVal owner As System.Windows.Forms.IWin32Window, _
                                    Optional title As String = "Save Application", _
                                    Optional defaultFileName As String = "", _
                                    Optional initialDirectory As String = "") As String
        Using sfd As New SaveFileDialog
            sfd.Title = title
            sfd.Filter = "Quality Window Applications |*.QWT"
            ' Only the base name is filled in, and AddExtension with DefaultExt then adds .QWT
            ' back. For example, Plant.QWT is offered as Plant.
            sfd.FileName = Path.GetFileNameWithoutExtension(defaultFileName)
            ' IIf evaluates both branches, so Settings.LastDirectory is read even when
            ' initialDirectory is given. That value is used only when the argument is empty.
            sfd.InitialDirectory = CStr(IIf(String.IsNullOrEmpty(initialDirectory), AdminViewModel.Instance.Settings.LastDirectory, initialDirectory))
            sfd.AutoUpgradeEnabled = True
            sfd.AddExtension = True
            sfd.DefaultExt = ".QWT"
            sfd.OverwritePrompt = True

            If sfd.ShowDialog(owner) = DialogResult.OK Then
                Return sfd.FileName
            Else
                Return ""
            End If
        End Using
    End Function

    ''' <summary>
    ''' FileOk handler that asks for confirmation, using the SaveAsDialogWarning resource text,
    ''' before an existing file is accepted. Answering No, which is the default button, sets
    ''' e.Cancel so the dialog stays open for another choice.
    ''' </summary>
    Private Shared Sub OnSaveDialogFileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim sfd As FileDialog = CType(sender, FileDialog)
        If Utils.FileExists(sfd.FileName) Then
            If MessageBox.Show(StringResources.Instance.GetString("SaveAsDialogWarning"), _
                               sfd.Title, _
                               MessageBoxButtons.YesNo, _
                               MessageBoxIcon.Exclamation, _
                               MessageBoxDefaultButton.Button2) = DialogResult.No Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' FileOk handler that refuses any existing file. It warns and cancels, which keeps the dialog
    ''' open until a new name is entered.
    ''' </summary>
    Private Shared Sub OnNewDialogFileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim sfd As FileDialog = CType(sender, FileDialog)
        Dim filename As String = sfd.FileName
        If Utils.FileExists(filename) Then
            MessageBox.Show("New Application file name must not already exist.", sfd.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Shows the open dialog through OpenDialogWrapper, passing only the start folder and the
    ''' multi-select flag. The string the wrapper returns is passed through unchanged.
    ''' </summary>
    Public Shared Function GetOpenFileName(ByVal owner As System.Windows.Forms.IWin32Window, _
                                    Optional initialDirectory As String = "", _
                                    Optional allowMulti As Boolean = True) As String
        Dim strResults As String
        Dim strInitDir As String

        Using ofd As New PELTENOR.LegacyCOM.Interop.QWDlg60.OpenDialogWrapper
            ' Start-folder fallback: the argument first, then Settings.LastDirectory, then
            ' Settings.DefaultDataDirectory, then the process's current directory.
            If Not String.IsNullOrEmpty(initialDirectory) Then
                strInitDir = initialDirectory
            ElseIf Not String.IsNullOrEmpty(AdminViewModel.Instance.Settings.LastDirectory) Then
                strInitDir = AdminViewModel.Instance.Settings.LastDirectory
            ElseIf Not String.IsNullOrEmpty(AdminViewModel.Instance.Settings.DefaultDataDirectory) Then
                strInitDir = AdminViewModel.Instance.Settings.DefaultDataDirectory
            Else
                strInitDir = Environment.CurrentDirectory
            End If
            strResults = ofd.GetOpenFileName(strInitDir, allowMulti)
        End Using

        Return strResults
    End Function

    ''' <summary>
    ''' Save dialog for .zip package files, prefilled with initialFile minus its extension. It
    ''' returns the path, or an empty string on cancel.
    ''' </summary>
    Public Shared Function GetSavePackageFileName(ByVal owner As System.Windows.Forms.IWin32Window, _
                                           ByVal initialDirectory As String, _
                                           ByVal initialFile As String) As String
        Using sfd As New System.Windows.Forms.SaveFileDialog
            sfd.Title = "Save Package File As..."
            sfd.OverwritePrompt = True
            sfd.Filter = "Quality Window Package File|*.zip"
            sfd.AutoUpgradeEnabled = True
            sfd.InitialDirectory = initialDirectory
            sfd.FileName = RemoveFileExtension(initialFile)

            ' Hooks in OnSaveDialogFileOk, which runs when the user accepts a name in the dialog.
            AddHandler sfd.FileOk, AddressOf OnSaveDialogFileOk
            If sfd.ShowDialog(owner) = DialogResult.OK Then
                Return sfd.FileName
            End If
            Return ""
        End Using
    End Function

    ''' <summary>
    ''' Save dialog for .qwz archives. Unlike the other dialogs here, it returns Nothing rather than
    ''' an empty string on cancel, so callers must test for Nothing.
    ''' </summary>
    Public Shared Function GetSaveArchiveFileName(ByVal owner As System.Windows.Forms.IWin32Window, Optional ByVal initialPath As String = "", Optional ByVal defaultFileName As String = "") As String
        Dim returnValue As String

        Using sfd As New System.Windows.Forms.SaveFileDialog
            sfd.Title = "Save Archive"
            sfd.OverwritePrompt = True
            sfd.Filter = "Quality Window Archive|*.qwz"
            sfd.AutoUpgradeEnabled = True
            sfd.InitialDirectory = initialPath
            sfd.FileName = defaultFileName

            AddHandler sfd.FileOk, AddressOf OnSaveDialogFileOk
            If sfd.ShowDialog(owner) = DialogResult.OK Then
                returnValue = sfd.FileName
            Else
                returnValue = Nothing
            End If
        End Using

        Return returnValue
    End Function

    Public Shared Function MakeDefaultArchiveFileName(ByVal fileName As String) As String
        ' Appends a timestamp in the form _yyyy-MM-dd-HH-mm-ss to the base name, so Plant.QWT
        ' gives Plant_ followed by the current date and 24-hour time. The zero-padded fields make
        ' names with the same base sort by time.
        Return GetFilePart(fileName, False) & Date.Now.ToString("_yyyy-MM-dd-HH-mm-ss")
    End Function

    Public Shared Function GetOpenArchiveFileName(ByVal owner As System.Windows.Forms.IWin32Window, _
                                           Optional initialDirectory As String = "") As String
        Dim startDirectory As String = ""
        Using dialog As New OpenFileDialog
            dialog.Title = "Open Archive"
            dialog.Filter = "Quality Window Archive|*.qwz"
            dialog.Multiselect = False
            dialog.AutoUpgradeEnabled = True

            ' Same start-folder fallback as GetOpenFileName.
            If Not String.IsNullOrEmpty(initialDirectory) Then
                startDirectory = initialDirectory
            ElseIf Not String.IsNullOrEmpty(AdminViewModel.Instance.Settings.LastDirectory) Then
                startDirectory = AdminViewModel.Instance.Settings.LastDirectory
            ElseIf Not String.IsNullOrEmpty(AdminViewModel.Instance.Settings.DefaultDataDirectory) Then
                startDirectory = AdminViewModel.Instance.Settings.DefaultDataDirectory
            Else
                startDirectory = Environment.CurrentDirectory
            End If

            ' A QWArchive subfolder of the start folder is preferred when it exists. That name has
            ' no extension, so PathExists tests it directly as a folder.
            If PathExists(PathCombine(startDirectory, "QWArchive")) Then
                dialog.InitialDirectory = PathCombine(startDirectory, "QWArchive")
            Else
                dialog.InitialDirectory = startDirectory
            End If

            If dialog.ShowDialog(owner) = DialogResult.OK Then
                Return dialog.FileName
            Else
                Return ""
            End If
        End Using

    End Function

    ''' <summary>
    ''' CSV save dialog with no owner window. It returns an empty string on cancel.
    ''' </summary>
    Public Shared Function GetSaveFileNameCSV() As String
        Using sfd As New System.Windows.Forms.SaveFileDialog
            sfd.Filter = "CSV Files |*.CSV"
            sfd.Title = "Save CSV File As..."
            sfd.OverwritePrompt = True
            sfd.CheckPathExists = True
            sfd.AutoUpgradeEnabled = True
            If sfd.ShowDialog() = DialogResult.OK Then
                Return sfd.FileName
            End If
            Return ""
        End Using
    End Function

    ''' <summary>
    ''' CSV open dialog with no owner window. It returns an empty string on cancel.
    ''' </summary>
    Public Shared Function GetOpenFileNameCSV() As String
        Using ofd As New OpenFileDialog
            ofd.Filter = "CSV Files |*.CSV"
            ofd.Title = "Open CSV file"
            ofd.CheckPathExists = True
            ofd.AutoUpgradeEnabled = True
            If ofd.ShowDialog() = DialogResult.OK Then
                Return ofd.FileName
            Else
                Return ""
            End If
        End Using
    End Function

    ''' <summary>
    ''' Folder picker rooted at the desktop directory, without a New Folder button. It returns
    ''' String.Empty on cancel.
    ''' </summary>
    Public Shared Function GetDirectoryPath() As String
        Using dialog As New Windows.Forms.FolderBrowserDialog
            dialog.RootFolder = Environment.SpecialFolder.DesktopDirectory
            dialog.ShowNewFolderButton = False
            If dialog.ShowDialog() = DialogResult.OK Then
                Return dialog.SelectedPath
            End If
        End Using
        Return String.Empty
    End Function

    Public Shared Function GetEnvironmentPath() As String
        ' Returns Nothing when the variable is not set.
        Return Environment.GetEnvironmentVariable("QW60PATH")
    End Function

    Public Shared Function GetCommonDataPath() As String
        ' Machine-wide data folder: two fixed subfolders under the common application data folder.
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvilor", "QualityWindow")
    End Function

    Public Shared Function FileExists(ByVal filename As String) As Boolean
        Return File.Exists(filename)
    End Function

    ''' <summary>
    ''' A name with an extension is taken as a file, and its folder from GetPathPart is tested;
    ''' otherwise the name itself is tested. So a folder name containing a dot, such as C:\v1.2, is
    ''' treated as a file.
    ''' </summary>
    Public Shared Function PathExists(ByVal fileName As String) As Boolean
        If Path.HasExtension(fileName) Then
            Return Directory.Exists(GetPathPart(fileName))
        Else
            Return Directory.Exists(fileName)
        End If
    End Function

    ''' <summary>
    ''' Uses the same file-or-folder rule as PathExists. Directory.CreateDirectory also creates any
    ''' missing parent folders and does nothing when the folder already exists.
    ''' </summary>
    Public Shared Sub CreateDirectory(ByVal filename As String)
        If Path.HasExtension(filename) Then
            Directory.CreateDirectory(GetPathPart(filename))
        Else
            Directory.CreateDirectory(filename)
        End If
    End Sub

    ''' <summary>
    ''' Syntax check only: it rejects blank input, characters from GetInvalidPathChars and relative
    ''' paths. Whether the path exists is not checked.
    ''' </summary>
    Public Shared Function IsValidPath(ByVal pathFileSpec As String) As Boolean
        If String.IsNullOrWhiteSpace(pathFileSpec) Then Return False
        If pathFileSpec.IndexOfAny(Path.GetInvalidPathChars()) <> -1 Then
            Return False
        End If
        If Not Path.IsPathRooted(pathFileSpec) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Finds the property by name, ignoring case, through TypeDescriptor and returns its
    ''' DisplayName. That comes from a DisplayName attribute, or else the property name itself. An
    ''' unknown property gives an empty string.
    ''' </summary>
    Public Shared Function GetPropertyDisplayName(ByVal component As Type, ByVal propertyName As String) As String
        Dim descriptor As System.ComponentModel.PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(component).Find(propertyName, True)

        If descriptor IsNot Nothing Then
            Return descriptor.DisplayName
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Does the same case-insensitive lookup on the runtime type of component, then reads the
    ''' value. A missing property gives Nothing. component itself must not be Nothing, because
    ''' GetType is called on it.
    ''' </summary>
    Public Shared Function GetPropertyValue(ByVal component As Object, ByVal propertyName As String) As Object
        Dim descriptor As System.ComponentModel.PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(component.GetType()).Find(propertyName, True)

        If descriptor IsNot Nothing Then
            Return descriptor.GetValue(component)
        Else
            Return Nothing
        End If
    End Function

    Public Shared Sub StartProcess(ByVal filename As String, ByVal arguments As String, ByVal startDirectory As String, Optional ByVal verb As String = "Open")
        ' UseShellExecute is needed for Verb to apply, and it lets filename be a document opened
        ' by its associated program.
        ' The name is joined to the start directory: Mono, unlike Windows, does not look for it there.
        Dim psInfo As New ProcessStartInfo With {.FileName = IO.Path.Combine(startDirectory, filename), _
                .Arguments = arguments, _
                .WorkingDirectory = startDirectory, _
                .Verb = verb, _
                .UseShellExecute = True, _
                .WindowStyle = ProcessWindowStyle.Normal}

        ' Exceptions from Process.Start, such as a file that cannot be found, reach the caller.
        ' The returned Process is not kept.
        Process.Start(psInfo)
    End Sub

    Public Shared Function GetInstallPath() As String
        Return AdminViewModel.Instance.Settings.InstallPath
    End Function

    Public Shared Function GetHelpIndexPath() As String
        Return PathCombine(GetInstallPath, "QW6AdminHelp.xml")
    End Function

    Public Shared Function PathReplaceVariables(ByVal pathFileName As String) As String
        ' Replaces every %AppPath% token, in any letter case (CompareMethod.Text), with the
        ' install path. A count of -1 means all occurrences, so %apppath%\Help becomes the install
        ' path followed by \Help.
        Return Replace(pathFileName, "%AppPath%", GetInstallPath, 1, -1, CompareMethod.Text)
    End Function

    ''' <summary>
    ''' Reads InstallDir from the product's key under HKEY_LOCAL_MACHINE, opened with ExecuteKey
    ''' (read) rights. A missing key or a missing value both give an empty string.
    ''' </summary>
    Public Shared Function GetInstallPathFromRegistry(productName As String) As String
        Dim result As String = ""

        Using regKey = My.Computer.Registry.LocalMachine.OpenSubKey("Software\Lorvilor\Products\" & productName, Microsoft.Win32.RegistryKeyPermissionCheck.Default, System.Security.AccessControl.RegistryRights.ExecuteKey)
            If regKey IsNot Nothing Then
                result = CStr(regKey.GetValue("InstallDir", ""))
            End If
        End Using

        Return result
    End Function

    ''' <summary>
    ''' ChangeExtension with Nothing drops the extension together with its dot, so a.QWT gives a.
    ''' Names without an extension are returned unchanged.
    ''' </summary>
    Public Shared Function RemoveFileExtension(ByVal filename As String) As String
        If Path.HasExtension(filename) Then
            Return Path.ChangeExtension(filename, Nothing)
        Else
            Return filename
        End If
    End Function

    Public Shared Function ChangeFileExtension(ByVal filename As String, ByVal newExtension As String) As String
        Return Path.ChangeExtension(filename, newExtension)
    End Function

    ''' <summary>
    ''' Behaves like ChangeFileExtension: an existing extension is replaced, not appended to, so
    ''' a.txt with .QWT gives a.QWT.
    ''' </summary>
    Public Shared Function AddFileExtension(ByVal filename As String, ByVal extension As String) As String
        Return Path.ChangeExtension(filename, extension)
    End Function

    ''' <summary>
    ''' Splits a command line at spaces outside double quotes, then strips the quotes from each
    ''' part. Example: /open "C:\My Files\a.QWT" /x gives /open, C:\My Files\a.QWT and /x.
    ''' </summary>
    Public Shared Function CreateArgs(ByVal commandLine As String) As String()
        Dim sb As New System.Text.StringBuilder(commandLine)
        Dim bIsInQuotes As Boolean = False

        For iChar As Integer = 0 To sb.Length - 1
            If sb(iChar).Equals(""""c) Then bIsInQuotes = Not bIsInQuotes
            ' Splitting spaces are turned into line feeds so that a single Split call cuts only at
            ' those. A line feed already present in the input also splits.
            If sb(iChar).Equals(" "c) AndAlso Not bIsInQuotes Then sb(iChar) = ChrW(10)
        Next

        ' RemoveEmptyEntries makes a run of several spaces act as one separator.
        Dim result() As String = sb.ToString.Split(New Char() {ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
        For i As Integer = 0 To result.Length - 1
            result(i) = ClearQuotes(result(i))
        Next

        Return result
    End Function

    ''' <summary>
    ''' Removes lone double-quote characters and collapses a doubled pair into one literal quote, so
    ''' "a""b" becomes a"b.
    ''' </summary>
    Private Shared Function ClearQuotes(ByVal stringWithQuotes As String) As String
        Dim iFirstQuote As Integer = stringWithQuotes.IndexOf(""""c)
        If iFirstQuote = -1 Then
            Return stringWithQuotes
        End If

        Dim sb As New System.Text.StringBuilder(stringWithQuotes)

        Dim iChar As Integer = iFirstQuote
        While iChar < sb.Length
            If sb(iChar).Equals(""""c) Then
                ' For a doubled pair, iChar moves onto the second quote, so that one is removed
                ' and the first is kept.
                If Not iChar = sb.Length - 1 AndAlso sb(iChar + 1).Equals(""""c) Then
                    iChar += 1
                End If
                ' Decrement runs first and returns iChar-1. The second argument then reads the
                ' lowered iChar, so Max picks the original index and the quote there is removed.
                ' Because iChar is now one lower, the += 1 below re-checks the character that
                ' shifted into the removed slot, or for a pair, steps past the kept quote.
                sb.Remove(Math.Max(System.Threading.Interlocked.Decrement(iChar), iChar + 1), 1)
            End If
            iChar += 1
        End While

        Return sb.ToString
    End Function

    Public Shared Sub Swap(ByRef value1 As Object, ByRef value2 As Object)
        Dim oTemp As Object

        oTemp = value1
        value1 = value2
        value2 = oTemp
    End Sub

    ''' <summary>
    ''' Creates a shortcut on the Windows Desktop.
    ''' </summary>
    ''' <param name="FileName">Complete path of file including extension)
    ''' that the shotcut will point to.</param>
    ''' <param name="Title">Description for the shortcut.</param>
    ''' <returns>A string indicating success or failure.</returns>
    Public Shared Function CreateShortCut(ByVal FileName As String, ByVal Title As String) As String
        Dim sMsg As String
        Dim oShortcut As IWshRuntimeLibrary.IWshShortcut

        ' The shell object is created before the Try, so a failure here is thrown to the caller
        ' instead of being returned as a message.
        Dim WshShell As IWshRuntimeLibrary.WshShell = New _
                IWshRuntimeLibrary.WshShell()

        ' create shortcut file name
        Dim sLinkFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), Path.GetFileNameWithoutExtension(FileName) & ".LNK")

        Try

            oShortcut = CType(WshShell.CreateShortcut(sLinkFile), IWshRuntimeLibrary.IWshShortcut)

            oShortcut.TargetPath = FileName
            oShortcut.WindowStyle = 1
            oShortcut.Description = Title
            oShortcut.WorkingDirectory = GetPathPart(FileName)
            oShortcut.Arguments = String.Empty
            ' Save writes the .LNK file. Any failure up to this point lands in the Catch, which
            ' returns an error message instead of throwing.
            oShortcut.Save()

            sMsg = "Shortcut '" & sLinkFile & "' created successfully."

        Catch ex As Exception
            sMsg = "Shortcut '" & sLinkFile & "' failed with error " & ex.Message
        End Try

        Return sMsg
    End Function

    ''' <summary>
    ''' Counts records from the file size. The / division is floating point, and CLng rounds to the
    ''' nearest whole number with ties to even, so 250 bytes with 100-byte records gives 2 and 350
    ''' bytes gives 4. A recordLen of 0 makes CLng throw, and so does a missing file when Length is
    ''' read.
    ''' </summary>
    Public Shared Function GetRecordCount(ByVal fileName As String, ByVal recordLen As Integer) As Long
        Dim fileSize As Long

        Dim fi As New FileInfo(fileName)
        fileSize = fi.Length

        Return CLng(fileSize / recordLen)
    End Function

    ''' <summary>
    ''' Creates an instance of every class in the executing assembly that implements TInterface.
    ''' </summary>
    ''' <typeparam name="TInterface">Generic type parameter specifying the results type.</typeparam>
    ''' <returns>A list of classes that are assignable to TInterface and can be instantiated.</returns>
    ''' <remarks>The classes must be marked as public and must have a parameterless constructor.</remarks>
    Public Shared Function CreateInstancesOf(Of TInterface)() As List(Of TInterface)
        Dim resultType As Type = GetType(TInterface)
        Dim result As New List(Of TInterface)
        ' GetExecutingAssembly is the assembly that holds Utils, so only types defined there are
        ' found.
        Dim types As System.Type() = System.Reflection.Assembly.GetExecutingAssembly().GetTypes()
        For Each candidateType In types
            ' GetConstructor(EmptyTypes) finds only a public parameterless constructor. Interfaces
            ' and abstract classes are skipped, and TInterface itself is included when it is a
            ' concrete class.
            If resultType.IsAssignableFrom(candidateType) AndAlso _
                        candidateType.IsClass AndAlso _
                        Not candidateType.IsAbstract AndAlso _
                        (Not (candidateType.GetConstructor(System.Type.EmptyTypes) Is Nothing)) Then
                ' A constructor that throws ends the whole call, and no partial list is returned.
                Dim obj As TInterface = CType(Activator.CreateInstance(candidateType), TInterface)
                result.Add(obj)
            End If
        Next

        Return result
    End Function


End Class
