' Stand-in for UTS_Core's station choice: projects and their stations from the local database.
Namespace UTSModule.Station
    Public Class Project
        Public Property Name As String
        Public Property Index As Integer
    End Class

    ''' <summary>A station's test packet. FileName is relative to this library's folder.</summary>
    Public Class Packet
        Private _content As String

        Public Property FileName As String

        Public Sub CreatePacket()
            _content = String.Empty
        End Sub

        ''' <summary>Throws when the file is missing.</summary>
        Public Sub LoadPacket()
            _content = IO.File.ReadAllText(IO.Path.Combine(UtsDb.Folder, FileName))
        End Sub
    End Class

    Public Class ProcessStation
        Public Property Name As String
        Public Property StationID As Integer
        Public Property ArtworkOrder As Integer
        Public Property ParentProject As Project
        Public Property Packet As Packet
    End Class

    ''' <summary>Lists the projects and the chosen project's stations; OK takes the chosen station.</summary>
    Public Class DlgLoadStation
        Inherits Form

        Private ReadOnly _cboProject As New ComboBox With {.Location = New Point(12, 12), .Width = 236, .DropDownStyle = ComboBoxStyle.DropDownList}
        Private ReadOnly _lstStation As New ListBox With {.Location = New Point(12, 42), .Size = New Size(236, 120)}

        Public Property UserInfo As Login.UserInfo
        Public ReadOnly Property ProcessStation As ProcessStation

        Public Sub New()
            Text = "Station"
            ClientSize = New Size(260, 205)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterScreen
            Dim btnOk As New Button With {.Text = "OK", .Location = New Point(92, 172)}
            Dim btnCancel As New Button With {.Text = "Cancel", .Location = New Point(173, 172), .DialogResult = DialogResult.Cancel}
            AddHandler btnOk.Click, Sub()
                                        If InitProjectStationWithoutShow(_cboProject.Text, _lstStation.Text) Then DialogResult = DialogResult.OK
                                    End Sub
            AddHandler _cboProject.SelectedIndexChanged, AddressOf ProjectChanged
            Controls.AddRange({_cboProject, _lstStation, btnOk, btnCancel})
            AcceptButton = btnOk
            CancelButton = btnCancel
            For Each row As DataRow In UtsDb.Query("select Name from projects order by ProjectIndex").Rows
                _cboProject.Items.Add(row("Name"))
            Next
        End Sub

        Private Sub ProjectChanged(sender As Object, e As EventArgs)
            _lstStation.Items.Clear()
            For Each row As DataRow In UtsDb.Query("select s.Name from stations s join projects p on p.ProjectIndex = s.ProjectIndex where p.Name = @p0 order by s.StationID", _cboProject.Text).Rows
                _lstStation.Items.Add(row("Name"))
            Next
        End Sub

        ''' <summary>Finds the station without showing the dialog; False when either name is unknown.</summary>
        Public Function InitProjectStationWithoutShow(projectName As String, stationName As String) As Boolean
            Dim table As DataTable = UtsDb.Query("select s.*, p.Name as ProjectName from stations s join projects p on p.ProjectIndex = s.ProjectIndex where p.Name = @p0 and s.Name = @p1", projectName, stationName)
            If table.Rows.Count = 0 Then Return False
            Dim row As DataRow = table.Rows(0)
            _ProcessStation = New ProcessStation With {
                .Name = CStr(row("Name")), .StationID = CInt(row("StationID")), .ArtworkOrder = CInt(row("ArtworkOrder")),
                .ParentProject = New Project With {.Name = CStr(row("ProjectName")), .Index = CInt(row("ProjectIndex"))},
                .Packet = New Packet With {.FileName = CStr(row("PacketFile"))}}
            Return True
        End Function

        ''' <summary>Opens with this project and station chosen.</summary>
        Public Overloads Function ShowDialog(projectName As String, stationName As String) As DialogResult
            _cboProject.SelectedItem = projectName
            _lstStation.SelectedItem = stationName
            Return ShowDialog()
        End Function
    End Class
End Namespace
