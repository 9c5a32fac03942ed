' A short host for ACDrawings: it does the host program's part and no more.
Imports System.IO
Imports System.Windows
Imports IxsaVel

Module Program

    <STAThread>
    Sub Main()
        Dim app As New Application()
        Dim unit As New ACDrawings()
        ' Lengths in metres and angles in radians, as SetUpDefaults uses them.
        unit.NumberOfBaysPerUnit = 3
        unit.NumberOfBundlesPerBay = 2
        unit.NumberOfFansPerBay = 2
        unit.TubeLength = 9
        unit.FanType = 1
        unit.MaxRailingPostSpacing = 2
        unit.InletNozzleOrientation = Math.PI / 2
        unit.OutletNozzleOrientation = -Math.PI / 2
        For Each heading In {"Customer", "Plant", "Service", "Item", "Job"}
            unit.TitleHeadings.Add(heading)
        Next
        unit.Notes.Add("All dimensions in mm.")
        unit.Notes.Add("Not to scale.")
        unit.DisplayType = ACDrawings.eACDisplayType.acdtUnit

        Dim window As New Window With {.Title = "IxsaVel example", .Width = 1000, .Height = 760, .Content = unit}
        ' The control draws itself on SizeChanged, before the window has loaded.
        AddHandler window.Loaded,
            Sub()
                Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
                unit.SaveAsDXF(Path.Combine(folder, "unit.dxf"))
                unit.SavePictureAs(ACDrawings.eDrawingType.dtPNG, Path.Combine(folder, "unit.png"))
            End Sub
        app.Run(window)
    End Sub

End Module
