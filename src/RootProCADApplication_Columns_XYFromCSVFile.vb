' Adds two macro commands that move point markers between the current drawing and a Shift_JIS text
' file of "x,y" lines. Startup registers both callbacks under Japanese command names, and Shutdown
' removes them again. Import reads lines until the first empty one and adds one point marker for
' each line with exactly two fields. Export walks the drawing's shapes with GetNextShape and
' writes one line per point marker.
Imports System.Windows.Forms
Imports RootPro.RootProCAD
Imports RootPro.RootProCAD.Geometry
Imports RootPro.RootProCAD.Command

Partial Public NotInheritable Class RootProCADApplication

    'CSV ファイルから点図形を作成するマクロコマンドの追加
    Private Sub RootProCADApplication_Startup(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Startup

        CommandManager.AddMacroCommand("座標をCSVファイルから読み込む", New MacroCommandCallback(AddressOf MacroCommandLoadCSVFile))
        CommandManager.AddMacroCommand("座標をCSVファイルに書き込む", New MacroCommandCallback(AddressOf MacroCommandSaveCSVFile))


    End Sub

    Private Sub RootProCADApplication_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown

        ' A fresh delegate to the same method on the same instance compares equal to the one
        ' registered at startup.
        CommandManager.RemoveMacroCommand(New MacroCommandCallback(AddressOf MacroCommandLoadCSVFile))
        CommandManager.RemoveMacroCommand(New MacroCommandCallback(AddressOf MacroCommandSaveCSVFile))


    End Sub

    Private Sub MacroCommandLoadCSVFile()
        Dim sf As RootPro.RootProCAD.Document = ActiveDocument
        Dim dr As RootPro.RootProCAD.Drawing = sf.CurrentDrawing

        Dim ofd As New System.Windows.Forms.OpenFileDialog()

        ofd.InitialDirectory = ""

        ofd.Filter = _
            "CSV files (*.csv)|*.csv|All files (*.*)|*.*"

        ofd.FilterIndex = 1

        ofd.RestoreDirectory = True

        ' If the dialog is cancelled, nothing is read, the drawing is unchanged and no message
        ' appears.
        If ofd.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            Exit Sub

        End If

        Dim csvPath As String = ofd.FileName

        Dim csvFile As System.IO.StreamReader = New System.IO.StreamReader(csvPath, System.Text.Encoding.GetEncoding("Shift_JIS"))
        Dim instring As String
        Dim strArray As String()
        Dim p As RootPro.RootProCAD.Geometry.Point2d

        Dim i As Integer = 0
        Try
        While Not csvFile.EndOfStream
            instring = csvFile.ReadLine()
            ' A zero-length line ends the import, so rows after a blank line are never read; a
            ' line holding only spaces is not zero-length.
            If instring.Length < 1 Then
                Exit While
            End If

            strArray = instring.Split(","c)

            ' UBound 1 means exactly two fields: "1.5,2" gives {"1.5","2"} and is used, while
            ' "1,2,3" (UBound 2) and a line with no comma (UBound 0) are skipped without counting.
            If UBound(strArray) = 1 Then
                ' Double.Parse reads "." as the decimal separator in any culture and throws on text
                ' that is not a number; the reader is closed all the same.
                p = Geometry.CreatePoint(Double.Parse(strArray(0), System.Globalization.CultureInfo.InvariantCulture), Double.Parse(strArray(1), System.Globalization.CultureInfo.InvariantCulture))

                ' Markers are added one at a time, so if a later line throws, the earlier markers
                ' stay in the drawing and the count message is not shown.
                dr.Shapes.AddPointMarker(p)
                i = i + 1

            End If

        End While

        Finally
        csvFile.Close()
        End Try

        MessageBox.Show(i & " 個の点図形を作成しました")

    End Sub


    Private Sub MacroCommandSaveCSVFile()
        Dim sf As RootPro.RootProCAD.Document = ActiveDocument
        Dim dr As RootPro.RootProCAD.Drawing = sf.CurrentDrawing

        Dim s As RootPro.RootProCAD.Shape = Nothing
        ' Passing Nothing gets the first shape; the loop below ends when GetNextShape returns
        ' Nothing.
        s = dr.Shapes.GetNextShape(s)

        Dim instring As String = ""
        Dim c As Integer = 0

        Dim sfd As New System.Windows.Forms.SaveFileDialog()

        sfd.InitialDirectory = ""

        sfd.FileName = "point_output.csv"

        sfd.Filter = _
            "CSV files (*.csv)|*.csv|All files (*.*)|*.*"


        sfd.Title = "保存先のファイルを選択してください"
        sfd.FilterIndex = 1

        sfd.RestoreDirectory = True

        If sfd.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            Exit Sub

        End If

        Dim csvPath As String = sfd.FileName


        Dim csvFile As System.IO.StreamWriter
        ' Append is False, so an existing file at this path is overwritten.
        csvFile = New System.IO.StreamWriter(csvPath, False, System.Text.Encoding.GetEncoding("Shift_JIS"))

        Dim w As Integer = 0
        While Not s Is Nothing
            ' Shapes are matched by the exact runtime class name, and only "PointMarkerShapeClass"
            ' is written.
            If s.GetType().Name = "PointMarkerShapeClass" Then
                Dim pmarker As PointMarkerShape = s
                ' Values are written with "." as the decimal separator in any culture, as the
                ' import command reads them.
                instring = pmarker.Point.X.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & _
                    pmarker.Point.Y.ToString(System.Globalization.CultureInfo.InvariantCulture) & vbCrLf

                csvFile.Write(instring)

                c += 1
            End If


            ' w counts every shape visited, not just point markers, so in a drawing of 12000
            ' shapes only the first 10000 are checked.
            w += 1
            If w >= 10000 Then
                Exit While
            End If

            ' Lets the window process pending messages between shapes during a long walk.
            System.Windows.Forms.Application.DoEvents()

            s = dr.Shapes.GetNextShape(s)
        End While

        csvFile.Close()

        ' c counts only the lines written, one per point marker.
        MessageBox.Show(c & " 個の点座標を書き込みしました")

    End Sub
End Class
