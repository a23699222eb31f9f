' Gathers operating system, memory and ready-drive details on a worker thread and shows them as
' name/value rows in a grouped list view. OnLoad starts RunLoadAsync, which stores a new
' cancellation source in _loadCancellation, runs BuildItems through Task.Run, and then applies the
' result on the UI thread through SafeUI. Closing the form cancels that source. On every path, the
' load's Finally disposes the source, and it clears the wait cursor unless the load was cancelled.
' Rows are matched to the list view's existing groups by name, ignoring case, and byte counts are
' scaled by 1024.
Imports System.IO
Imports System.Threading

Public Class SysInfoDialog
    ''' <summary>
    ''' Immutable row data built off the UI thread; a null value becomes an empty string, so the
    ''' list view subitem is never null.
    ''' </summary>
    Private NotInheritable Class ItemDescriptor
        Public ReadOnly GroupKey As String
        Public ReadOnly Name As String
        Public ReadOnly Value As String

        Public Sub New(groupKey As String, name As String, value As String)
            Me.GroupKey = groupKey
            Me.Name = name
            Me.Value = If(value, String.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' Created by RunLoadAsync, cancelled by CancelLoad when the form closes, and disposed and
    ''' cleared by DisposeCancellation when the load ends.
    ''' </summary>
    Private _loadCancellation As CancellationTokenSource

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' The task is not awaited, so OnLoad returns at once while the load continues;
        ' RunLoadAsync catches its own exceptions.
        RunLoadAsync()
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' Cancelling before base closing makes BuildItems stop at its next token check, and
        ' RunLoadAsync then skips applying results.
        CancelLoad()
        MyBase.OnFormClosing(e)
    End Sub

    Private Async Function RunLoadAsync() As Task
        EnableWaitCursor(True)
        _loadCancellation = New CancellationTokenSource()
        Dim token = _loadCancellation.Token

        Try
            ' The token is also passed to Task.Run, so a cancellation before the task starts
            ' cancels it without running BuildItems.
            Dim items = Await Task.Run(Function()
                                           Return BuildItems(token)
                                       End Function, token)
            ' The form may have closed while the worker ran, so the token is checked again after
            ' the await; a cancellation here skips to the silent catch, and the results are
            ' discarded.
            token.ThrowIfCancellationRequested()
            ApplyItemsToListView(items)
            If Not IsDisposed AndAlso Not Disposing Then
                SysInfoListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            End If
        Catch ex As OperationCanceledException
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            ' Cancellation and disposal only follow closing, so they are ignored; any other
            ' failure shows a generic message.
            MessageBox.Show(Me, "An error occurred while loading system info.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' After a cancellation the form is closing, so the cursor is left alone rather than
            ' touching a form being torn down.
            If Not token.IsCancellationRequested AndAlso Not IsDisposed AndAlso Not Disposing Then
                EnableWaitCursor(False)
            End If

            ' The source is disposed on every path and the field is set to Nothing, so a later
            ' CancelLoad finds nothing to cancel.
            DisposeCancellation()
        End Try
    End Function


    Private Function BuildItems(token As CancellationToken) As Generic.List(Of ItemDescriptor)

        Dim items As New Generic.List(Of ItemDescriptor)(64)
        ' The token is checked between every property read, so a cancel takes effect after at most
        ' one more read.
        token.ThrowIfCancellationRequested()

        'queue OS properties
        items.Add(New ItemDescriptor("ComputerGroup", "Operating System", My.Computer.Info.OSFullName))
        token.ThrowIfCancellationRequested()
        items.Add(New ItemDescriptor("ComputerGroup", "Platform", My.Computer.Info.OSPlatform))
        token.ThrowIfCancellationRequested()
        items.Add(New ItemDescriptor("ComputerGroup", "Version", My.Computer.Info.OSVersion))
        token.ThrowIfCancellationRequested()
        items.Add(New ItemDescriptor("ComputerGroup", "Physical Memory", FormatBytes(My.Computer.Info.AvailablePhysicalMemory)))
        token.ThrowIfCancellationRequested()
        items.Add(New ItemDescriptor("ComputerGroup", "Virtual Memory", FormatBytes(My.Computer.Info.AvailableVirtualMemory)))
        token.ThrowIfCancellationRequested()
        items.Add(New ItemDescriptor("ComputerGroup", "Total Physical Memory", FormatBytes(My.Computer.Info.TotalPhysicalMemory)))
        token.ThrowIfCancellationRequested()
        items.Add(New ItemDescriptor("ComputerGroup", "Total Virtual Memory", FormatBytes(My.Computer.Info.TotalVirtualMemory)))
        token.ThrowIfCancellationRequested()
        items.Add(New ItemDescriptor("ComputerGroup", "UI Culture", My.Computer.Info.InstalledUICulture.DisplayName))

        'add drive info
        Dim drives() As DriveInfo = DriveInfo.GetDrives()
        For Each drive As DriveInfo In drives
            token.ThrowIfCancellationRequested()
            ' Drives that are not ready, such as an empty optical drive, are skipped entirely, and
            ' they produce no rows.
            If drive.IsReady Then
                Dim groupKey As String
                ' These keys must match names of groups defined on SysInfoListView, ignoring case,
                ' or the rows appear ungrouped; CDRom shares the removable group.
                Select Case drive.DriveType
                    Case DriveType.Unknown
                        groupKey = "UnknownGroup"
                    Case DriveType.Removable, DriveType.CDRom
                        groupKey = "RemovableGroup"
                    Case DriveType.Fixed
                        groupKey = "FixedGroup"
                    Case DriveType.Network
                        groupKey = "NetworkGroup"
                    Case Else
                        groupKey = "OtherGroup"
                End Select

                items.Add(New ItemDescriptor(groupKey, "Drive Name", drive.Name))
                token.ThrowIfCancellationRequested()

                Dim volumeLabel As String = String.Empty
                ' If reading the label throws, "N/A" is shown instead, so this drive's remaining
                ' rows are still produced.
                Try
                    volumeLabel = drive.VolumeLabel
                Catch
                    volumeLabel = "N/A"
                End Try
                items.Add(New ItemDescriptor(groupKey, "Volume Label", volumeLabel))
                token.ThrowIfCancellationRequested()

                items.Add(New ItemDescriptor(groupKey, "Drive Type", drive.DriveType.ToString()))
                token.ThrowIfCancellationRequested()

                Dim driveFormat As String = String.Empty
                Try
                    driveFormat = drive.DriveFormat
                Catch
                    driveFormat = "N/A"
                End Try
                items.Add(New ItemDescriptor(groupKey, "Drive Format", driveFormat))
                token.ThrowIfCancellationRequested()

                ' The size properties return Long; FormatBytesSafe checks for a negative value
                ' before the unsigned conversion.
                items.Add(New ItemDescriptor(groupKey, "Total Size", FormatBytesSafe(drive.TotalSize)))
                token.ThrowIfCancellationRequested()

                items.Add(New ItemDescriptor(groupKey, "Total Free Space", FormatBytesSafe(drive.TotalFreeSpace)))
                token.ThrowIfCancellationRequested()

                items.Add(New ItemDescriptor(groupKey, "Available Free Space", FormatBytesSafe(drive.AvailableFreeSpace)))
            End If
        Next

        Return items
    End Function

    ''' <summary>
    ''' Linear scan. It returns Nothing for a null collection, a null or empty key, or no match, and
    ''' a Nothing group leaves the item ungrouped.
    ''' </summary>
    Private Shared Function FindGroupByName(groups As ListViewGroupCollection, key As String) As ListViewGroup
        If groups Is Nothing OrElse String.IsNullOrEmpty(key) Then
            Return Nothing
        End If
        For Each group As ListViewGroup In groups
            If String.Equals(group.Name, key, StringComparison.OrdinalIgnoreCase) Then
                Return group
            End If
        Next
        Return Nothing
    End Function

    Private Sub ApplyItemsToListView(items As Generic.List(Of ItemDescriptor))
        ' Group lookup and item creation happen inside SafeUI, so they run on the UI thread. After
        ' the Await in RunLoadAsync the code is already on that thread, so the action normally
        ' runs inline.
        SafeUI(Sub()
                   Dim groups As ListViewGroupCollection = SysInfoListView.Groups
                   Dim xitems As New Generic.List(Of ListViewItem)(items.Count)
                   For Each item In items
                       Dim group As ListViewGroup = FindGroupByName(groups, item.GroupKey)
                       Dim listItem As New ListViewItem({item.Name, item.Value}, -1, group)
                       xitems.Add(listItem)
                   Next
                   ' Wrapping the single AddRange in BeginUpdate and EndUpdate makes the list
                   ' repaint once, and the Finally resumes painting even if AddRange throws.
                   SysInfoListView.BeginUpdate()
                   Try
                       SysInfoListView.Items.AddRange(xitems.ToArray())
                   Finally
                       SysInfoListView.EndUpdate()
                   End Try
               End Sub)
    End Sub

#Region " System Info Worker "

    ''' <summary>
    ''' Runs the action directly on the UI thread, or queues it with BeginInvoke without waiting for
    ''' it. It does nothing if the form is disposed or disposing. A queued action's own exceptions
    ''' are raised later, outside this Try.
    ''' </summary>
    Private Sub SafeUI(action As Action)
        If IsDisposed OrElse Disposing Then
            Return
        End If
        Try
            If InvokeRequired Then
                BeginInvoke(action)
            Else
                action()
            End If
        Catch ex As ObjectDisposedException
            'Don't fucking care, it means the form was closed before we could update the UI.
        Catch ex As InvalidOperationException
            'noop
        End Try
    End Sub

    ''' <summary>
    ''' Routed through SafeUI so that it never sets the cursor on a disposed form.
    ''' </summary>
    Private Sub EnableWaitCursor(value As Boolean)
        SafeUI(Sub()
                   UseWaitCursor = value
               End Sub)
    End Sub

    ''' <summary>
    ''' The field is copied to a local first, and an ObjectDisposedException from a source that has
    ''' already been disposed is ignored.
    ''' </summary>
    Private Sub CancelLoad()
        Dim cts As CancellationTokenSource = _loadCancellation
        If cts IsNot Nothing Then
            Try
                cts.Cancel()
            Catch ex As ObjectDisposedException
            End Try
        End If
    End Sub

    Private Sub DisposeCancellation()
        Dim cts As CancellationTokenSource = _loadCancellation
        If cts IsNot Nothing Then
            cts.Dispose()
            _loadCancellation = Nothing
        End If
    End Sub

#End Region

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' A negative value yields "N/A"; otherwise, for example, 5368709120 becomes "5 GB".
    ''' </summary>
    Private Shared Function FormatBytesSafe(value As Long) As String
        If value < 0 Then
            Return "N/A"
        End If
        Return FormatBytes(CULng(value))
    End Function

    ''' <summary>
    ''' Divides by 1024 until the value is below 1024 or the unit reaches PB, then prints at most
    ''' two decimals. For example, 1536 becomes 1.5 and gives "1.5 KB", and 0 gives "0 B".
    ''' </summary>
    Private Shared Function FormatBytes(bytes As ULong) As String
        Dim units() As String = {"B", "KB", "MB", "GB", "TB", "PB"}
        Dim size As Double = CDbl(bytes)
        Dim index As Integer = 0
        ' The index cap keeps very large values in PB; for example, 2048 PB stays as "2048 PB"
        ' instead of running past the units array.
        Do While size >= 1024 AndAlso index < units.Length - 1
            size /= 1024
            index += 1
        Loop
        Return $"{size:0.##} {units(index)}"
    End Function

End Class
