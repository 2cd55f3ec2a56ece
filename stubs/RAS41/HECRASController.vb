' STAND-IN: the river model's controller is a host program that this machine lacks. This plain
' replacement computes no hydraulics. It reads a project file of lines
'   Node=<river>,<reach>,<RS>,<node type, empty for a cross section>
'   Output=<plan title>,<river>,<reach>,<RS>,<variable number>,<profile 1 value>,...,<profile 5 value>
' and hands those nodes and values back through the members that WPTNET calls.

''' <summary>
''' Opens a project file, keeps its current plan and answers geometry and output questions from it.
''' </summary>
Public Class HECRASController

    Private ReadOnly projectGeometry As New HECRASGeometry
    ' Keyed by plan,river,reach,RS,variable as they stand in the file; holds the five profile values.
    Private ReadOnly outputs As New Dictionary(Of String, Double())
    Private ReadOnly plans As New HashSet(Of String)
    Private currentPlan As String = Nothing

    Public Sub Project_Open(file As String)

        projectGeometry.Nodes.Clear()
        outputs.Clear()
        plans.Clear()
        currentPlan = Nothing

        For Each line As String In IO.File.ReadAllLines(file)
            If line.StartsWith("Node=") Then
                projectGeometry.Nodes.Add(line.Substring(5).Split(","c))
            ElseIf line.StartsWith("Output=") Then
                Dim fields As String() = line.Substring(7).Split(","c)
                plans.Add(fields(0))
                outputs(String.Join(",", fields, 0, 5)) = fields.Skip(5).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Makes the plan of that title current. Answers False, and leaves the current plan as it was,
    ''' when the project has no such plan.
    ''' </summary>
    Public Function Plan_SetCurrent(title As String) As Boolean

        If Not plans.Contains(title) Then Return False
        currentPlan = title
        Return True

    End Function

    ' There is no window to show here.
    Public Sub Compute_ShowComputationWindow()
    End Sub

    ''' <summary>
    ''' Answers True with no messages when a plan is current, else False with one message.
    ''' msg is a String array indexed from 1.
    ''' </summary>
    Public Function Compute_CurrentPlan(ByRef nmsg As Long, ByRef msg As Array) As Boolean

        If currentPlan Is Nothing Then
            nmsg = 1
            msg = Array.CreateInstance(GetType(String), {1}, {1})
            msg.SetValue("No plan is current.", 1)
            Return False
        End If

        nmsg = 0
        msg = Array.CreateInstance(GetType(String), {0}, {1})
        Return True

    End Function

    ''' <summary>
    ''' Gives the node count of that river and reach, with their RS names and node types in file
    ''' order, in String arrays indexed from 1.
    ''' </summary>
    Public Sub Geometry_GetNodes(river As Long, reach As Long, ByRef nnodes As Long, ByRef rsnames As Array, ByRef nodetypes As Array)

        Dim reachNodes As List(Of String()) = projectGeometry.ReachNodes(river, reach)

        nnodes = reachNodes.Count
        rsnames = Array.CreateInstance(GetType(String), {reachNodes.Count}, {1})
        nodetypes = Array.CreateInstance(GetType(String), {reachNodes.Count}, {1})

        For n As Integer = 1 To reachNodes.Count
            rsnames.SetValue(reachNodes(n - 1)(2), n)
            nodetypes.SetValue(reachNodes(n - 1)(3), n)
        Next

    End Sub

    Public Function Geometry() As HECRASGeometry

        Geometry = projectGeometry

    End Function

    ''' <summary>
    ''' Gives the current plan's value for the n-th node of that reach, that profile (1 to 5) and
    ''' that variable number, and 0 where the project has none. updn is not used here.
    ''' </summary>
    Public Function Output_NodeOutput(river As Long, reach As Long, n As Long, updn As Integer, profile As Long, variable As Long) As Double

        Dim values As Double() = Nothing
        Dim key As String = String.Join(",", currentPlan, river, reach, projectGeometry.NodeRS(river, reach, n), variable)

        If outputs.TryGetValue(key, values) Then Return values(CInt(profile) - 1)
        Return 0

    End Function

End Class

''' <summary>
''' The project's nodes, each as the fields river, reach, RS and node type.
''' </summary>
Public Class HECRASGeometry

    Friend ReadOnly Nodes As New List(Of String())

    Friend Function ReachNodes(river As Long, reach As Long) As List(Of String())

        ReachNodes = Nodes.Where(Function(node) node(0) = river.ToString() AndAlso node(1) = reach.ToString()).ToList()

    End Function

    ''' <summary>
    ''' The RS of the n-th node (from 1) of that river and reach.
    ''' </summary>
    Public Function NodeRS(river As Long, reach As Long, n As Long) As String

        NodeRS = ReachNodes(river, reach)(CInt(n) - 1)(2)

    End Function

End Class
