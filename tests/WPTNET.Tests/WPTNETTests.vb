''' <summary>
''' Runs WPTNET's Main with the arguments a user types, on stubs/Sample.prj and a scratch folder of
''' its own, and reads what it writes. In the sample, RS 200 is the second node and the bridge the
''' third, so they stand on lines 2 and 3 of each file.
''' </summary>
Public Class WPTNETTests
    Implements IDisposable

    Private ReadOnly scratch As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))

    Public Sub New()
        IO.Directory.CreateDirectory(scratch)
        Globalization.CultureInfo.CurrentCulture = Globalization.CultureInfo.InvariantCulture
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(scratch, True)
    End Sub

    Private Sub RunMain(plan As String, variable As String)
        WPT_NET.WPTNET.Main({IO.Path.Combine(AppContext.BaseDirectory, "Sample.prj"), plan, variable, "Scratch=" & scratch})
    End Sub

    Private Function Run(plan As String, variable As String) As String()
        RunMain(plan, variable)
        Return IO.File.ReadAllLines(IO.Path.Combine(scratch, variable & ".csv"))
    End Function

    ' Checks the header, the ExistCond row of RS 200 and that the bridge row is all zeros, and
    ' answers the file's lines.
    Private Function AssertJob(variable As String, header As String, row200 As String) As String()
        Dim lines As String() = Run("ExistCond", variable)
        Assert.Equal(header, lines(0))
        Assert.Equal(row200, lines(2))
        Assert.Equal(String.Join(",", Enumerable.Repeat("0", header.Split(","c).Length)), lines(3))
        Return lines
    End Function

    <Fact>
    Public Sub LosDf()
        Dim lines As String() = AssertJob("los_df", "Riv_Sta,LOB,ROB,Avg_Bank_El,WSEL10YR,WSEL25YR,WSEL50YR,WSEL100YR,WSEL500YR,xArea",
                                          "200,103.9,103.6,103.6,104.2,104.7,105.1,105.5,106.3,706.6")
        ' At RS 300 the left bank is the lower one.
        Assert.StartsWith("300,104.8,105.3,104.8,", lines(1))
    End Sub

    <Fact>
    Public Sub Nodes()
        AssertJob("nodes", "Riv_Sta", "200")
    End Sub

    <Fact>
    Public Sub WsDf()
        AssertJob("ws_df", "Riv_Sta,10YR,25YR,50YR,100YR,500YR", "200,104.2,104.7,105.1,105.5,106.3")
    End Sub

    <Fact>
    Public Sub ChannelInfo()
        AssertJob("channel_info", "Riv_Sta,LOB,ROB,TopWidth,Invert,WS10,WS25,WS50,WS100,WS500,VEL10,VEL25,VEL50,VEL100,VEL500,WETP10,WETP25,WETP50,WETP100,WETP500,QArea10,QArea25,QArea50,QArea100,QArea500",
                  "200,103.9,103.6,54.1,97.8,104.2,104.7,105.1,105.5,106.3,1.7,2.31,2.73,3.12,3.97,56.6,57.9,59,60,62.1,706.6,799.7,878.2,960.2,1134.8")
    End Sub

    <Fact>
    Public Sub Inverts()
        AssertJob("inverts", "Riv_Sta,Invert", "200,97.8")
    End Sub

    <Fact>
    Public Sub VelDf()
        AssertJob("vel_df", "Riv_Sta,Vel10,Vel25,Vel50,Vel100,Vel500", "200,1.7,2.31,2.73,3.12,3.97")
    End Sub

    <Fact>
    Public Sub FlowDf()
        AssertJob("flow_df", "Riv_Sta,Q10YR,Q25YR,Q50YR,Q100YR,Q500YR", "200,1200,1850,2400,3000,4500")
    End Sub

    <Fact>
    Public Sub ComputePrintsItsLineAndWritesNoFile()
        Dim console0 As IO.TextWriter = Console.Out
        Dim printed As New IO.StringWriter
        Console.SetOut(printed)
        Try
            RunMain("ExistCond", "compute")
        Finally
            Console.SetOut(console0)
        End Try
        Assert.Equal("RAS Plan File Computed!" & Environment.NewLine & Environment.NewLine, printed.ToString())
        Assert.Empty(IO.Directory.GetFiles(scratch))
    End Sub

    <Fact>
    Public Sub ArgumentThatOnlyContainsAVariableNameWritesNoFile()
        RunMain("ExistCond", "xlos_df")
        Assert.Empty(IO.Directory.GetFiles(scratch))
    End Sub

    <Fact>
    Public Sub PlanArgumentChoosesWhoseValuesAreRead()
        ' ExistCond's row at RS 200 is 200,104.2,104.7,105.1,105.5,106.3 (see WsDf).
        Assert.Equal("200,103.8,104.3,104.7,105.1,105.9", Run("PropCond", "ws_df")(2))
    End Sub

    <Fact>
    Public Sub SecondRunReplacesTheFileRatherThanAppending()
        Run("ExistCond", "inverts")
        Assert.Equal(5, Run("ExistCond", "inverts").Length)
    End Sub

    <Fact>
    Public Sub SelectLesserOnATieGivesThatValue()
        Assert.Equal(2.9, WPT_NET.WPTNET.SelectLesser(2.9, 2.9))
    End Sub

End Class
