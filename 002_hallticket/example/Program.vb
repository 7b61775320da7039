' Calls one public method of hallclass and prints what comes back:
'   mono example.exe printhall|printhalleo|printhallea|printhalle REGNO...
'   mono example.exe getregnos
'   mono example.exe getsdata PROCEDURE
'   mono example.exe getsdatap PROCEDURE @NAME=VALUE...
'   mono example.exe OpenConnection4
Module Program
    Sub Main(ByVal args As String())
        Dim hall As New hallticket.hallclass()
        Try
            Select Case args(0)
                Case "getregnos"
                    Console.WriteLine("getregnos: """ & hall.getregnos() & """")
                Case "getsdata"
                    PrintRows(hall.getsdata(args(1)))
                Case "getsdatap"
                    Dim cmd As New SqlCommand()
                    For Each pair In args.Skip(2)
                        ' The name is the text before the first '=' and the value is everything
                        ' after it, so "@note=a=b" gives name "@note" and value "a=b". A pair with
                        ' no '=' uses the whole pair as both name and value, because IndexOf
                        ' returns -1 and Substring(0) keeps everything.
                        cmd.Parameters.AddWithValue(pair.Split("="c)(0), pair.Substring(pair.IndexOf("="c) + 1))
                    Next
                    PrintRows(hall.getsdatap(args(1), cmd))
                Case "OpenConnection4"
                    Dim conn As SqlConnection = hall.OpenConnection4()
                    Console.WriteLine("OpenConnection4: " & conn.State.ToString())
                    hall.CloseConnection(conn)
                    Console.WriteLine("CloseConnection: " & conn.State.ToString())
                Case Else
                    ' Any other first argument is taken as a method name and called late-bound
                    ' once per remaining argument, each call in its own Try so one failing regno
                    ' does not stop the rest.
                    For Each regno In args.Skip(1)
                        Try
                            ' If prints "done" when the call returns Nothing.
                            Console.WriteLine(args(0) & "(" & regno & "): " & If(CallByName(hall, args(0), CallType.Method, regno), "done"))
                        Catch ex As Exception
                            ' Prefers the inner exception's message so the called method's own
                            ' error shows, falling back to ex when there is none.
                            Console.WriteLine(args(0) & "(" & regno & "): " & If(ex.InnerException, ex).Message)
                        End Try
                    Next
            End Select
        Catch ex As Exception
            Console.WriteLine(args(0) & ": " & ex.Message)
        End Try
    End Sub

    Sub PrintRows(ByVal table As DataTable)
        For Each row As DataRow In table.Rows
            Console.WriteLine(String.Join(" | ", row.ItemArray))
        Next
        ' The count is printed even when the table has no rows.
        Console.WriteLine(table.Rows.Count & " rows")
    End Sub
End Module
