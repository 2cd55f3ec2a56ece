' Command-line tool that drives a HECRASController. It opens a project, makes a plan current,
' computes it, reads node geometry and per-node output for river 1, reach 1, and writes one chosen
' table to a CSV file in a scratch folder. Main sorts the arguments into a project path, a plan
' name, a keyword and a folder. It then fills a matrix in which row i+1 holds node i and row 0 is
' left for a header. The matrix goes to the matching *2CSV writer, whose path comes from
' ConcatOutputFile. Every run computes the plan first, whatever the keyword.
Imports RAS41


Module WPTNET

    ''' <summary>
    ''' Writes a 2-D matrix as CSV. Row 0 is never read: its slot becomes the fixed header, and rows
    ''' 1 to GetLength(0)-1 become one data line each, using columns 0 to 9. For example, a matrix
    ''' dimensioned (3, 10) has four rows and gives a header plus three data lines. A matrix with a
    ''' single row gives a header only.
    ''' </summary>
    Private Sub LOSMTX2CSV(arr As System.Array, path As String)

        Dim currentstring As String = ""
        Dim outputfolder As String = path


        ' The writer below opens in append mode, so deleting first is what stops a second run from
        ' adding rows after the old ones. Both branches then produce identical content.
        If IO.File.Exists(outputfolder) Then

            ' Delete the existing File
            IO.File.Delete(outputfolder)

            ' Create the file, if the FileExist function returns True.
            Using sw As New IO.StreamWriter(outputfolder, True)

                ' GetLength(0) counts rows, including the placeholder row 0 that Main never fills.
                For i As Long = 0 To arr.GetLength(0) - 1

                    ' The header replaces row 0 rather than being written before it, so any value
                    ' stored in row 0 is dropped.
                    If i = 0 Then
                        currentstring = "Riv_Sta,LOB,ROB,Avg_Bank_El,WSEL10YR,WSEL25YR,WSEL50YR,WSEL100YR,WSEL500YR,xArea"
                        sw.WriteLine(currentstring)
                    Else
                        ' Each value is converted to text by string concatenation, so the current
                        ' culture's number formatting applies. Rows that Main skipped still print
                        ' as zeros.
                        currentstring = "" & arr(i, 0) & "," & arr(i, 1) & "," & arr(i, 2) & "," & arr(i, 3) & "," & arr(i, 4) & "," & arr(i, 5) & "," & arr(i, 6) & "," & arr(i, 7) & "," & arr(i, 8) & "," & arr(i, 9)
                        sw.WriteLine(currentstring)
                    End If


                Next

                ' Using disposes the writer again at End Using; closing twice is harmless.
                sw.Flush()
                sw.Close()

            End Using

        Else

            ' With no existing file, append mode simply creates a new one.
            Using sw As New IO.StreamWriter(outputfolder, True)

                For i As Long = 0 To arr.GetLength(0) - 1

                    If i = 0 Then
                        currentstring = "Riv_Sta,LOB,ROB,Avg_Bank_El,WSEL10YR,WSEL25YR,WSEL50YR,WSEL100YR,WSEL500YR,xArea"
                        sw.WriteLine(currentstring)
                    Else
                        currentstring = "" & arr(i, 0) & "," & arr(i, 1) & "," & arr(i, 2) & "," & arr(i, 3) & "," & arr(i, 4) & "," & arr(i, 5) & "," & arr(i, 6) & "," & arr(i, 7) & "," & arr(i, 8) & "," & arr(i, 9)
                        sw.WriteLine(currentstring)
                    End If

                Next

                sw.Flush()
                sw.Close()

            End Using

        End If

    End Sub

    ''' <summary>
    ''' Same delete-then-append pattern as LOSMTX2CSV, for a six-column matrix: columns 0 to 5 under
    ''' a six-name header. Any further matrix columns are not written.
    ''' </summary>
    Private Sub WSMTX2CSV(arr As System.Array, path As String)

        Dim currentstring As String = ""
        Dim outputfolder As String = path


        If IO.File.Exists(outputfolder) Then

            ' Delete the existing File
            IO.File.Delete(outputfolder)

            ' Create the file, if the FileExist function returns True.
            Using sw As New IO.StreamWriter(outputfolder, True)

                For i As Long = 0 To arr.GetLength(0) - 1

                    If i = 0 Then
                        currentstring = "Riv_Sta,10YR,25YR,50YR,100YR,500YR"
                        sw.WriteLine(currentstring)
                    Else
                        ' The matrix must have at least six columns, or the access past column 5
                        ' throws IndexOutOfRangeException.
                        currentstring = "" & arr(i, 0) & "," & arr(i, 1) & "," & arr(i, 2) & "," & arr(i, 3) & "," & arr(i, 4) & "," & arr(i, 5)
                        sw.WriteLine(currentstring)
                    End If


                Next

                sw.Flush()
                sw.Close()

            End Using

        Else

            Using sw As New IO.StreamWriter(outputfolder, True)

                For i As Long = 0 To arr.GetLength(0) - 1

                    If i = 0 Then
                        currentstring = "Riv_Sta,10YR,25YR,50YR,100YR,500YR"
                        sw.WriteLine(currentstring)
                    Else
                        currentstring = "" & arr(i, 0) & "," & arr(i, 1) & "," & arr(i, 2) & "," & arr(i, 3) & "," & arr(i, 4) & "," & arr(i, 5)
                        sw.WriteLine(currentstring)
                    End If

                Next

                sw.Flush()
                sw.Close()

            End Using

        End If

    End Sub

    ''' <summary>
    ''' Same pattern again for the six-column matrix built in Main's "vel_df" case; only the header
    ''' text differs from WSMTX2CSV.
    ''' </summary>
    Private Sub VELMTX2CSV(arr As System.Array, path As String)

        Dim currentstring As String = ""
        Dim outputfolder As String = path


        If IO.File.Exists(outputfolder) Then

            ' Delete the existing File
            IO.File.Delete(outputfolder)

            ' Create the file, if the FileExist function returns True.
            Using sw As New IO.StreamWriter(outputfolder, True)

                For i As Long = 0 To arr.GetLength(0) - 1

                    If i = 0 Then
                        currentstring = "Riv_Sta,Vel10,Vel25,Vel50,Vel100,Vel500"
                        sw.WriteLine(currentstring)
                    Else
                        ' Columns 0 to 5 of row i; row 0 is never read.
                        currentstring = "" & arr(i, 0) & "," & arr(i, 1) & "," & arr(i, 2) & "," & arr(i, 3) & "," & arr(i, 4) & "," & arr(i, 5)
                        sw.WriteLine(currentstring)
                    End If


                Next

                sw.Flush()
                sw.Close()

            End Using

        Else

            Using sw As New IO.StreamWriter(outputfolder, True)

                For i As Long = 0 To arr.GetLength(0) - 1

                    If i = 0 Then
                        currentstring = "Riv_Sta,Vel10,Vel25,Vel50,Vel100,Vel500"
                        sw.WriteLine(currentstring)
                    Else
                        currentstring = "" & arr(i, 0) & "," & arr(i, 1) & "," & arr(i, 2) & "," & arr(i, 3) & "," & arr(i, 4) & "," & arr(i, 5)
                        sw.WriteLine(currentstring)
                    End If

                Next

                sw.Flush()
                sw.Close()

            End Using

        End If

    End Sub

    ''' <summary>
    ''' Unlike the other writers, this one takes a 1-D array (Main passes Single values) and reads
    ''' it with a single index. A 2-D array would fail at arr(i).
    ''' </summary>
    Private Sub NodesMTX2CSV(arr As System.Array, path As String)

        Dim currentstring As String = ""
        Dim outputfolder As String = path


        If IO.File.Exists(outputfolder) Then

            ' Delete the existing File
            IO.File.Delete(outputfolder)

            ' Create the file, if the FileExist function returns True.
            Using sw As New IO.StreamWriter(outputfolder, True)

                For i As Long = 0 To arr.GetLength(0) - 1

                    If i = 0 Then
                        currentstring = "Riv_Sta"
                        sw.WriteLine(currentstring)
                    Else
                        ' Element 0 is skipped in favour of the header, matching the other
                        ' writers' row-0 convention.
                        currentstring = "" & arr(i)
                        sw.WriteLine(currentstring)
                    End If


                Next

                sw.Flush()
                sw.Close()

            End Using

        Else

            Using sw As New IO.StreamWriter(outputfolder, True)

                For i As Long = 0 To arr.GetLength(0) - 1

                    If i = 0 Then
                        currentstring = "Riv_Sta"
                        sw.WriteLine(currentstring)
                    Else
                        currentstring = "" & arr(i)
                        sw.WriteLine(currentstring)
                    End If


                Next

                sw.Flush()
                sw.Close()

            End Using

        End If

    End Sub

    ''' <summary>
    ''' Two-column variant: column 0 and column 1 of each row after row 0, under a two-name header.
    ''' </summary>
    Private Sub INVMTX2CSV(arr As System.Array, path As String)

        Dim currentstring As String = ""
        Dim outputfolder As String = path


        If IO.File.Exists(outputfolder) Then

            ' Delete the existing File
            IO.File.Delete(outputfolder)

            ' Create the file, if the FileExist function returns True.
            Using sw As New IO.StreamWriter(outputfolder, True)

                For i As Long = 0 To arr.GetLength(0) - 1

                    If i = 0 Then
                        currentstring = "Riv_Sta,Invert"
                        sw.WriteLine(currentstring)
                    Else
                        ' For a matrix dimensioned (nnodes, 2), column 2 exists but is never
                        ' written.
                        currentstring = "" & arr(i, 0) & "," & arr(i, 1)
                        sw.WriteLine(currentstring)
                    End If


                Next

                sw.Flush()
                sw.Close()

            End Using

        Else

            Using sw As New IO.StreamWriter(outputfolder, True)

                For i As Long = 0 To arr.GetLength(0) - 1

                    If i = 0 Then
                        currentstring = "Riv_Sta,Invert"
                        sw.WriteLine(currentstring)
                    Else
                        currentstring = "" & arr(i, 0) & "," & arr(i, 1)
                        sw.WriteLine(currentstring)
                    End If


                Next

                sw.Flush()
                sw.Close()

            End Using

        End If

    End Sub

    ''' <summary>
    ''' Six-column variant used by Main's "flow_df" case; the layout and file handling are identical
    ''' to WSMTX2CSV.
    ''' </summary>
    Private Sub FLOWMTX2CSV(arr As System.Array, path As String)

        Dim currentstring As String = ""
        Dim outputfolder As String = path


        If IO.File.Exists(outputfolder) Then

            ' Delete the existing File
            IO.File.Delete(outputfolder)

            ' Create the file, if the FileExist function returns True.
            Using sw As New IO.StreamWriter(outputfolder, True)

                For i As Long = 0 To arr.GetLength(0) - 1

                    If i = 0 Then
                        currentstring = "Riv_Sta,Q10YR,Q25YR,Q50YR,Q100YR,Q500YR"
                        sw.WriteLine(currentstring)
                    Else
                        currentstring = "" & arr(i, 0) & "," & arr(i, 1) & "," & arr(i, 2) & "," & arr(i, 3) & "," & arr(i, 4) & "," & arr(i, 5)
                        sw.WriteLine(currentstring)
                    End If


                Next

                sw.Flush()
                sw.Close()

            End Using

        Else

            Using sw As New IO.StreamWriter(outputfolder, True)

                For i As Long = 0 To arr.GetLength(0) - 1

                    If i = 0 Then
                        currentstring = "Riv_Sta,Q10YR,Q25YR,Q50YR,Q100YR,Q500YR"
                        sw.WriteLine(currentstring)
                    Else
                        currentstring = "" & arr(i, 0) & "," & arr(i, 1) & "," & arr(i, 2) & "," & arr(i, 3) & "," & arr(i, 4) & "," & arr(i, 5)
                        sw.WriteLine(currentstring)
                    End If

                Next

                sw.Flush()
                sw.Close()

            End Using

        End If

    End Sub

    ''' <summary>
    ''' Widest writer: columns 0 to 24 of each row after row 0, under a 25-name header. The matrix
    ''' built in the "channel_info" case has 26 columns, so its column 25 is not written.
    ''' </summary>
    Private Sub CHANMTX2CSV(arr As System.Array, path As String)

        Dim currentstring As String = ""
        Dim outputfolder As String = path


        If IO.File.Exists(outputfolder) Then

            ' Delete the existing File
            IO.File.Delete(outputfolder)

            ' Create the file, if the FileExist function returns True.
            Using sw As New IO.StreamWriter(outputfolder, True)

                For i As Long = 0 To arr.GetLength(0) - 1

                    If i = 0 Then
                        currentstring = "Riv_Sta,LOB,ROB,TopWidth,Invert,WS10,WS25,WS50,WS100,WS500,VEL10,VEL25,VEL50,VEL100,VEL500,WETP10,WETP25,WETP50,WETP100,WETP500,QArea10,QArea25,QArea50,QArea100,QArea500"
                        sw.WriteLine(currentstring)
                    Else
                        ' The field order here must stay aligned with the 25 header names above.
                        ' Inserting a column in only one of the two places shifts every label
                        ' after it.
                        currentstring = "" & arr(i, 0) & "," & arr(i, 1) & "," & arr(i, 2) & "," & arr(i, 3) & "," & arr(i, 4) &
                            "," & arr(i, 5) & "," & arr(i, 6) & "," & arr(i, 7) & "," & arr(i, 8) & "," & arr(i, 9) &
                            "," & arr(i, 10) & "," & arr(i, 11) & "," & arr(i, 12) & "," & arr(i, 13) & "," & arr(i, 14) &
                            "," & arr(i, 15) & "," & arr(i, 16) & "," & arr(i, 17) & "," & arr(i, 18) & "," & arr(i, 19) &
                            "," & arr(i, 20) & "," & arr(i, 21) & "," & arr(i, 22) & "," & arr(i, 23) & "," & arr(i, 24)
                        sw.WriteLine(currentstring)
                    End If


                Next

                sw.Flush()
                sw.Close()

            End Using

        Else

            Using sw As New IO.StreamWriter(outputfolder, True)

                For i As Long = 0 To arr.GetLength(0) - 1

                    If i = 0 Then
                        currentstring = "Riv_Sta,LOB,ROB,TopWidth,Invert,WS10,WS25,WS50,WS100,WS500,VEL10,VEL25,VEL50,VEL100,VEL500,WETP10,WETP25,WETP50,WETP100,WETP500,QArea10,QArea25,QArea50,QArea100,QArea500"
                        sw.WriteLine(currentstring)
                    Else
                        currentstring = "" & arr(i, 0) & "," & arr(i, 1) & "," & arr(i, 2) & "," & arr(i, 3) & "," & arr(i, 4) &
                                                "," & arr(i, 5) & "," & arr(i, 6) & "," & arr(i, 7) & "," & arr(i, 8) & "," & arr(i, 9) &
                                                "," & arr(i, 10) & "," & arr(i, 11) & "," & arr(i, 12) & "," & arr(i, 13) & "," & arr(i, 14) &
                                                "," & arr(i, 15) & "," & arr(i, 16) & "," & arr(i, 17) & "," & arr(i, 18) & "," & arr(i, 19) &
                                                "," & arr(i, 20) & "," & arr(i, 21) & "," & arr(i, 22) & "," & arr(i, 23) & "," & arr(i, 24)
                        sw.WriteLine(currentstring)
                    End If
                Next

                sw.Flush()
                sw.Close()

            End Using

        End If

    End Sub

    ''' <summary>
    ''' Writes one line per element of the first dimension, each prefixed with a fixed label and
    ''' joined with ", ". Unlike the CSV writers, it opens the file in overwrite mode and writes no
    ''' header row.
    ''' </summary>
    Private Sub VARS2TXT(arr As System.Array, path As String)

        Dim outputfolder As String = path

        If IO.File.Exists(outputfolder) Then

            IO.File.Delete(outputfolder)

            Using sw As New IO.StreamWriter(outputfolder)
                For i As Long = 0 To arr.GetLength(0) - 1

                    ' With the {0} format overload, String.Join's result is substituted into the
                    ' label template.
                    sw.WriteLine("GetCommandLineArgs: {0}", String.Join(", ", arr(i)))

                Next
                sw.Flush()
                sw.Close()
            End Using

        Else

            ' The empty file is created and closed at once so the handle is released before
            ' StreamWriter reopens the same path.
            IO.File.Create(outputfolder).Close()

            Using sw As New IO.StreamWriter(outputfolder)
                For i As Long = 0 To arr.GetLength(0) - 1

                    sw.WriteLine("GetCommandLineArgs: {0}", String.Join(", ", arr(i)))

                Next
                sw.Flush()
                sw.Close()
            End Using

        End If

    End Sub

    ''' <summary>
    ''' The parameters are untyped, so the call is late-bound on whatever object is passed. Replace
    ''' removes every occurrence, matching case exactly. For example, "Scratch=C:\tmp" with
    ''' "Scratch=" gives "C:\tmp".
    ''' </summary>
    Public Function RemoveCharacter(stringToCleanUp, characterToRemove)

        RemoveCharacter = stringToCleanUp.Replace(characterToRemove, "")

    End Function

    ''' <summary>
    ''' Returns the smaller argument; on a tie it returns arg2, which is equal anyway. For example,
    ''' (101.4, 99.8) gives 99.8. If either value is NaN, the &gt;= test is False and arg1 is
    ''' returned.
    ''' </summary>
    Public Function SelectLesser(arg1 As Double, arg2 As Double) As Double

        SelectLesser = 0

        If arg1 >= arg2 Then
            SelectLesser = arg2
        Else
            SelectLesser = arg1
        End If

    End Function

    ''' <summary>
    ''' Builds scratchfolder\filename plus an extension chosen case-insensitively from arg2. "csv"
    ''' is tested before "txt"; if neither appears, the result is an empty string. For example,
    ''' ("C:\s", "los_df", "CSV") gives "C:\s\los_df.csv". An empty scratchfolder leaves just the
    ''' file name, which resolves against the working directory.
    ''' </summary>
    Public Function ConcatOutputFile(scratchfolder As String, filename As String, arg2 As String) As String

        ConcatOutputFile = ""

        If (arg2.ToLower).Contains("csv") Then
            ConcatOutputFile = IO.Path.Combine(scratchfolder, filename & ".csv")
        ElseIf (arg2.ToLower).Contains("txt") Then
            ConcatOutputFile = IO.Path.Combine(scratchfolder, filename & ".txt")
        End If

    End Function

    ''' <summary>
    ''' Parses the arguments, computes the current plan, and then writes at most one table, chosen
    ''' by the keyword. If no argument matches a keyword, variable stays empty, no Case matches, and
    ''' only the computation happens.
    ''' </summary>
    Sub Main(ByVal args() As String)

        Dim hecrasfile As String = ""
        Dim hecrasplan As String = ""
        Dim variable As String = ""
        Dim scratchfolder As String = ""
        Dim outputfile = ""

        Dim ratio As Long
        Dim runs As System.Array

        'GLOBAL OUTVARS

        Dim i_df As Long
        Dim q_df As Long
        Dim ws_df As Long
        Dim vel_df As Long
        Dim x_df As Long
        Dim xsta_df As Long
        Dim noor_df As Long
        Dim botw_df As Long
        Dim wetp_df As Long
        Dim qarea As Long

        Dim los_mtx As Double(,)
        Dim ws_mtx As Double(,)
        Dim chan_mtx As Double(,)
        Dim inv_mtx As Double(,)
        Dim vel_mtx As Double(,)
        Dim flow_mtx As Double(,)

        Dim riv As Long
        Dim reach As Long
        Dim nnodes As Long

        Dim rsnames As System.Array
        Dim revnames As System.Array

        ' The branches are tested in order and the first match wins. A later argument overwrites
        ' an earlier one of the same kind. The whole lowercased argument is stored, so Select Case
        ' below matches only when an argument equals a keyword exactly, such as "ws_df". An
        ' argument like "out_ws_df" is kept but selects nothing.
        For Each arg As String In args
            ' The project test comes first, so an argument ending in "prj" is never treated as a
            ' plan or a keyword.
            If arg.ToLower.EndsWith("prj") Then
                hecrasfile = arg
            ElseIf arg.ToLower.Contains("interim") Or arg.ToLower.Contains("existcond") Or arg.ToLower.Contains("propcond") Then
                hecrasplan = arg
            ElseIf arg.ToLower.Contains("los_df") Then
                variable = arg.ToLower
            ElseIf arg.ToLower.Contains("nodes") Then
                variable = arg.ToLower
            ElseIf arg.ToLower.Contains("ws_df") Then
                variable = arg.ToLower
            ElseIf arg.ToLower.Contains("vel_df") Then
                variable = arg.ToLower
            ElseIf arg.ToLower.Contains("channel_info") Then
                variable = arg.ToLower
            ElseIf arg.ToLower.Contains("inverts") Then
                variable = arg.ToLower
            ElseIf arg.ToLower.Contains("flow_df") Then
                variable = arg.ToLower
            ElseIf arg.ToLower.Contains("compute") Then
                variable = arg.ToLower
            ElseIf arg.ToLower.Contains("scratch=") Then
                ' The prefix test is case-insensitive, but RemoveCharacter strips only the exact
                ' text "Scratch=".
                scratchfolder = RemoveCharacter(arg, "Scratch=")
            End If

        Next

        ' ratio is used only as the fifth Output_NodeOutput argument for the last column of the
        ' "los_df" table.
        ratio = 1
        ' An empty String array with lower bound 1 (length 0, lower bound 1), passed to
        ' Compute_CurrentPlan.
        runs = Array.CreateInstance(GetType(String), {0}, {1})

        ' Variable codes passed as the last argument of Output_NodeOutput; each Case picks some of
        ' them for its columns.
        i_df = 2
        q_df = 5
        ws_df = 198
        vel_df = 197
        x_df = 12
        xsta_df = 25
        noor_df = 7
        botw_df = 64
        wetp_df = 12
        qarea = 16

        ' Placeholder sizes only. Each Case below reallocates its own matrix from nnodes before
        ' filling it.
        los_mtx = New Double(1, 10) {}
        ws_mtx = New Double(1, 6) {}
        chan_mtx = New Double(1, 25) {}
        inv_mtx = New Double(1, 2) {}
        vel_mtx = New Double(1, 6) {}
        flow_mtx = New Double(1, 6) {}

        ' Every geometry and output call below uses river 1, reach 1.
        riv = 1
        reach = 1

        ' Both arrays use lower bound 1, which is why the loops below index them as i + 1.
        rsnames = Array.CreateInstance(GetType(String), {0}, {1})
        revnames = Array.CreateInstance(GetType(String), {0}, {1})

        'Open up the HEC-RAS Application

        Dim comm As HECRASController = New HECRASController
        ' Steps run in a fixed order: open the project, make the plan current, then compute.
        ' Output read later comes from this plan.
        comm.Project_Open(hecrasfile)
        comm.Plan_SetCurrent(hecrasplan)
        comm.Compute_ShowComputationWindow()

        Dim compute As Long

        ' Runs whatever the keyword is, so even a table-only request recomputes the plan.
        comm.Compute_CurrentPlan(compute, runs)

        ' Blocks for 2.7 seconds between the compute call and the first geometry read.
        System.Threading.Thread.Sleep(2700)

        ' Fills nnodes and the name arrays that every Case loops over.
        comm.Geometry_GetNodes(riv, reach, nnodes, rsnames, revnames)

        Select Case variable

            Case "los_df"

                ' Dimension bounds are inclusive: nnodes + 1 rows (0 to nnodes) by 11 columns.
                ' Node i fills row i + 1, so row 0 stays zero for the writer's header. With nnodes
                ' = 0 the loop does not run and the CSV holds only its header.
                los_mtx = New Double(CInt(nnodes), 10) {}

                For i = 0 To nnodes - 1

                    ' Only nodes with an empty revnames entry are filled. Other rows keep their
                    ' zeros but are still written.
                    If revnames(i + 1) = "" Then

                        los_mtx(i + 1, 0) = comm.Geometry().NodeRS(riv, reach, i + 1)
                        los_mtx(i + 1, 1) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 1, vel_df)
                        los_mtx(i + 1, 2) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 1, ws_df)
                        ' Column 3 holds the lesser of columns 1 and 2; for example, 101.4 and
                        ' 99.8 give 99.8.
                        los_mtx(i + 1, 3) = SelectLesser(los_mtx(i + 1, 1), los_mtx(i + 1, 2))
                        los_mtx(i + 1, 4) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 1, i_df)

                        ' Columns 4 to 8 fetch the same variable code, i_df, with the fifth
                        ' argument stepping from 1 to 5.
                        los_mtx(i + 1, 5) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 2, i_df)
                        los_mtx(i + 1, 6) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 3, i_df)
                        los_mtx(i + 1, 7) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 4, i_df)
                        los_mtx(i + 1, 8) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 5, i_df)

                        los_mtx(i + 1, 9) = comm.Output_NodeOutput(riv, reach, i + 1, 0, ratio, x_df)
                    End If

                Next

                'Call the function
                outputfile = ConcatOutputFile(scratchfolder, variable, "CSV")

                LOSMTX2CSV(los_mtx, outputfile)

            Case "nodes"

                Dim nodes_mtx As Single()

                ' Indices 0 to nnodes; element 0 is left for the header.
                nodes_mtx = New Single(CInt(nnodes)) {}

                For i = 0 To nnodes - 1

                    If revnames(i + 1) = "" Then

                        ' The Double value is narrowed on assignment to the Single array.
                        nodes_mtx(i + 1) = CType(comm.Geometry().NodeRS(riv, reach, i + 1), Double)
                    End If

                Next

                'Call the function
                outputfile = ConcatOutputFile(scratchfolder, variable, "CSV")

                NodesMTX2CSV(nodes_mtx, outputfile)

            Case "ws_df"

                ' Columns 1 to 5 fetch i_df with the fifth argument 1 to 5; matrix column 6 is
                ' allocated but never filled.
                ws_mtx = New Double(CInt(nnodes), 6) {}

                For i = 0 To nnodes - 1

                    If revnames(i + 1) = "" Then

                        ws_mtx(i + 1, 0) = comm.Geometry().NodeRS(riv, reach, i + 1)
                        ws_mtx(i + 1, 1) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 1, i_df)
                        ws_mtx(i + 1, 2) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 2, i_df)
                        ws_mtx(i + 1, 3) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 3, i_df)
                        ws_mtx(i + 1, 4) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 4, i_df)
                        ws_mtx(i + 1, 5) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 5, i_df)

                    End If

                Next

                'Call the function
                outputfile = ConcatOutputFile(scratchfolder, variable, "CSV")

                WSMTX2CSV(ws_mtx, outputfile)

            Case "channel_info"

                ' Twenty-six columns are allocated and 0 to 24 are filled: five single values,
                ' then four groups of five that each step the fifth argument from 1 to 5.
                chan_mtx = New Double(CInt(nnodes), 25) {}

                For i = 0 To nnodes - 1

                    If revnames(i + 1) = "" Then

                        chan_mtx(i + 1, 0) = comm.Geometry().NodeRS(riv, reach, i + 1)
                        chan_mtx(i + 1, 1) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 1, vel_df)
                        chan_mtx(i + 1, 2) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 1, ws_df)
                        chan_mtx(i + 1, 3) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 1, botw_df)
                        chan_mtx(i + 1, 4) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 1, q_df)
                        chan_mtx(i + 1, 5) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 1, i_df)
                        chan_mtx(i + 1, 6) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 2, i_df)
                        chan_mtx(i + 1, 7) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 3, i_df)
                        chan_mtx(i + 1, 8) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 4, i_df)
                        chan_mtx(i + 1, 9) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 5, i_df)
                        chan_mtx(i + 1, 10) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 1, xsta_df)
                        chan_mtx(i + 1, 11) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 2, xsta_df)
                        chan_mtx(i + 1, 12) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 3, xsta_df)
                        chan_mtx(i + 1, 13) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 4, xsta_df)
                        chan_mtx(i + 1, 14) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 5, xsta_df)
                        chan_mtx(i + 1, 15) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 1, qarea)
                        chan_mtx(i + 1, 16) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 2, qarea)
                        chan_mtx(i + 1, 17) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 3, qarea)
                        chan_mtx(i + 1, 18) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 4, qarea)
                        chan_mtx(i + 1, 19) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 5, qarea)
                        chan_mtx(i + 1, 20) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 1, wetp_df)
                        chan_mtx(i + 1, 21) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 2, wetp_df)
                        chan_mtx(i + 1, 22) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 3, wetp_df)
                        chan_mtx(i + 1, 23) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 4, wetp_df)
                        chan_mtx(i + 1, 24) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 5, wetp_df)
                    End If

                Next

                'Call the function
                outputfile = ConcatOutputFile(scratchfolder, variable, "CSV")

                CHANMTX2CSV(chan_mtx, outputfile)

            Case "inverts"

                ' Column 1 holds the q_df output for the fifth argument 1; column 2 stays unused.
                inv_mtx = New Double(CInt(nnodes), 2) {}

                For i = 0 To nnodes - 1

                    If revnames(i + 1) = "" Then

                        inv_mtx(i + 1, 0) = comm.Geometry().NodeRS(riv, reach, i + 1)
                        inv_mtx(i + 1, 1) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 1, q_df)
                    End If

                Next

                'Call the function
                outputfile = ConcatOutputFile(scratchfolder, variable, "CSV")

                INVMTX2CSV(inv_mtx, outputfile)

            Case "vel_df"

                ' Columns 1 to 5 fetch xsta_df with the fifth argument 1 to 5.
                vel_mtx = New Double(CInt(nnodes), 6) {}

                For i = 0 To nnodes - 1

                    If revnames(i + 1) = "" Then

                        vel_mtx(i + 1, 0) = comm.Geometry().NodeRS(riv, reach, i + 1)
                        vel_mtx(i + 1, 1) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 1, xsta_df)
                        vel_mtx(i + 1, 2) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 2, xsta_df)
                        vel_mtx(i + 1, 3) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 3, xsta_df)
                        vel_mtx(i + 1, 4) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 4, xsta_df)
                        vel_mtx(i + 1, 5) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 5, xsta_df)
                    End If

                Next

                'Call the function
                outputfile = ConcatOutputFile(scratchfolder, variable, "CSV")

                VELMTX2CSV(vel_mtx, outputfile)

            Case "flow_df"

                ' Columns 1 to 5 fetch noor_df with the fifth argument 1 to 5.
                flow_mtx = New Double(CInt(nnodes), 6) {}

                For i = 0 To nnodes - 1

                    If revnames(i + 1) = "" Then

                        flow_mtx(i + 1, 0) = comm.Geometry().NodeRS(riv, reach, i + 1)
                        flow_mtx(i + 1, 1) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 1, noor_df)
                        flow_mtx(i + 1, 2) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 2, noor_df)
                        flow_mtx(i + 1, 3) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 3, noor_df)
                        flow_mtx(i + 1, 4) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 4, noor_df)
                        flow_mtx(i + 1, 5) = comm.Output_NodeOutput(riv, reach, i + 1, 0, 5, noor_df)
                    End If

                Next

                'Call the function
                outputfile = ConcatOutputFile(scratchfolder, variable, "CSV")

                FLOWMTX2CSV(flow_mtx, outputfile)

            Case "compute"

                ' This keyword writes no file; the computation above is the whole job.
                Console.WriteLine("RAS Plan File Computed!" & Environment.NewLine)

        End Select

    End Sub

End Module
