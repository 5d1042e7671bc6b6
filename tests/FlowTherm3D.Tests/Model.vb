''' <summary>
''' Test helper: the shipped sample model (data/channel_2x2x4.dat) loaded into the module, and result
''' files of it made by the program's own solver with the conditions of the sample's README.
''' </summary>
Friend Module Model
    ''' <summary>A fresh folder for one test's files.</summary>
    Public Function WorkDir() As String
        Dim d = Path.Combine(Path.GetTempPath(), "ft3d-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>Copies the sample into dir and reads it with DfileInputU; returns its path (Fm).</summary>
    Public Function LoadSample(dir As String) As String
        Dim fm = Path.Combine(dir, "channel.dat")
        File.Copy(DataFile("channel_2x2x4.dat"), fm, True)
        DirOpen = dir
        KdataChange = 0
        InitDataT = 0 : InitDataV = 0
        DfileInputU(fm)
        FlowTh3DCom.Fm = fm
        Return fm
    End Function

    ''' <summary>Sets the README's conditions for a steady (mstat 0) or unsteady (1) run.</summary>
    Public Sub SetConditions(mstat As Integer)
        FlowTh3DCom.Mstat = mstat
        NKmax = 30 : EpsCalc = 0.001 : Kconv = 1 : KindWall = 0 : KindFlow = 0 : Cratio = 0.1
        TimeMax = 20 : Ntime = 10 : DtimeInit = 0.01 : DvelMax = 0.05
        If InitDataT = 0 Then
            ReDim TempiF(Nmat)
            For m = 1 To Nmat
                TempiF(m) = 20
            Next
        End If
    End Sub

    ''' <summary>Runs the solver form FlowTh3DCal4 into fy (its Load does the whole run).</summary>
    Public Sub RunSolver(fy As String)
        FlowTh3DCom.Fy = fy
        Dialogs.Expect()
        Dim f As New FlowTh3DCal4
        f.Show()
        Dialogs.Pump()
    End Sub

    ''' <summary>Loads the sample into dir and writes its steady or unsteady result; returns Fy.</summary>
    Public Function SampleResult(dir As String, mstat As Integer) As String
        LoadSample(dir)
        SetConditions(mstat)
        Dim fy = Path.Combine(dir, If(mstat = 0, "steady.rep", "unsteady.rep"))
        RunSolver(fy)
        Return fy
    End Function
End Module
