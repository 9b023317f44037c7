Imports System.Data
Imports System.IO
Imports System.Data.Sql


''' <summary>
''' Opens one connection to GKMobile.sdf in the application folder at construction and keeps it open
''' for the object's lifetime. If opening fails, it is only logged.
''' </summary>
Public Class ksDB

    Dim ConnSQL As System.Data.SqlServerCe.SqlCeConnection = Nothing

    Sub New()
        Try
            ConnSQL = New System.Data.SqlServerCe.SqlCeConnection("Data Source = " & g_App.Path & "\GKMobile.sdf")
            ConnSQL.Open()
        Catch ex As Exception
            Call GlobaleVars.Protokoll("ksDB.New : " & ex.ToString, True, 0)
        End Try
    End Sub


    ''' <summary>
    ''' Every statement is logged before it runs. Errors are logged, never thrown. The caller always
    ''' gets a table: the rows filled so far, or an empty one on failure.
    ''' </summary>
    Public Function ExecSQL(ByVal _szSQl As String, Optional ByVal strFrom As String = "") As DataTable

        Dim rt As New DataTable
        ' Each call has its own adapter: threads share this object, and with a field one call
        ' could run or dispose another's.
        Dim dASQL As System.Data.SqlServerCe.SqlCeDataAdapter = Nothing

        Try
            Call GlobaleVars.Protokoll(_szSQl, False, 0)

            ' Wenn SELECT in Benutzung, aber nicht freigegeben, wirft ADO einen allg. 
            ' unspezifizierten Fehler bei der  dA =-Zuwesiung

            ' Execute SQL command; add resulting rows to DataTable

            dASQL = New System.Data.SqlServerCe.SqlCeDataAdapter(_szSQl, Me.ConnSQL)
            dASQL.Fill(rt)

        Catch ex As System.Data.SqlServerCe.SqlCeException
            ' SqlCeExceptions with this HResult are dropped without a log entry. All others are
            ' logged.
            If ex.HResult.ToString("X") = "80040E3E" Then

            Else
                Call GlobaleVars.Protokoll("ksDB.ExecSQL SqlCeException: " & _szSQl & vbCrLf & " => " & ex.Message, True, 0)
            End If

        Catch ex As Exception
            Call GlobaleVars.Protokoll("ksDB.ExecSQL Exception: " & _szSQl & vbCrLf & " => " & ex.Message, True, 0)
        Finally
            ExecSQL = rt
            rt = Nothing
            If Not dASQL Is Nothing Then
                dASQL.SelectCommand.Dispose()
                dASQL.Dispose()
            End If
            dASQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the affected row count, or 0 on an error other than SqlCeException. The command is
    ''' disposed in every case.
    ''' </summary>
    Function ExecSQLNonQuery(ByVal _szSQl As String, Optional ByVal strFrom As String = "") As Integer
        Dim rt As Integer = 0
        Dim cmdSQL As System.Data.SqlServerCe.SqlCeCommand = Nothing ' one per call, as in ExecSQL

        Try
            Try
                'Create and execute the SqlCommand object

                cmdSQL = New System.Data.SqlServerCe.SqlCeCommand(_szSQl, Me.ConnSQL)

                Call GlobaleVars.Protokoll(_szSQl, False, 0)

                rt = cmdSQL.ExecuteNonQuery
            Catch ex As System.Data.SqlServerCe.SqlCeException

                If ex.HResult.ToString("X") = "80040E3E" Then
                Else
                    Call GlobaleVars.Protokoll("ksDB..ExecSQLNonQuery: " & _szSQl & vbCrLf & " => " & ex.Message, True, 0)
                End If

            Catch ex As Exception
                Call GlobaleVars.Protokoll("ksDB.ExecSQLNonQuery( : " & _szSQl & vbCrLf & " => " & ex.Message, True, 0)
                rt = 0
            End Try
        Finally
            ExecSQLNonQuery = rt
            rt = 0
            If Not cmdSQL Is Nothing Then
                cmdSQL.Dispose()
                cmdSQL = Nothing
            End If

        End Try
    End Function
End Class
