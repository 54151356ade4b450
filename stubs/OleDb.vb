' STAND-IN: Mono has no OleDb provider. This is a small replacement, compiled into the library
' where the real provider is missing, for the members the library calls. An Access file is here an
' SQLite file with the same tables: the SQL goes unchanged to System.Data.SQLite on the file that
' Data Source names, and the Jet database password is its key. Parameters bind by position (?).
Imports System.Data.SQLite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend mConn As New SQLiteConnection
        Private mConnectionString As String = ""

        Public Property ConnectionString As String
            Get
                Return mConnectionString
            End Get
            Set(ByVal value As String)
                mConnectionString = value
                Dim dataSource As String = ""
                Dim password As String = Nothing
                ' Only Data Source and Jet OLEDB:Database Password are read, with the key matched
                ' case-insensitively; Provider and every other key are ignored, while the real
                ' OleDbConnection loads the provider the string names.
                For Each parte As String In value.Split(";"c)
                    Dim pos As Integer = parte.IndexOf("="c)
                    If pos < 0 Then Continue For
                    Dim chiave As String = parte.Substring(0, pos).Trim.ToLowerInvariant
                    Select Case chiave
                        Case "data source"
                            dataSource = parte.Substring(pos + 1).Trim
                        Case "jet oledb:database password"
                            password = parte.Substring(pos + 1)
                    End Select
                Next
                Dim builder As New SQLiteConnectionStringBuilder
                builder.DataSource = dataSource
                If Not String.IsNullOrEmpty(password) Then builder.Password = password
                mConn.ConnectionString = builder.ConnectionString
            End Set
        End Property

        Public Sub Open()
            mConn.Open()
        End Sub
        Public Sub Close()
            mConn.Close()
        End Sub
        Public Sub Dispose()
            mConn.Dispose()
        End Sub
    End Class

    Public Class OleDbCommand
        Private mCmd As New SQLiteCommand
        Private mConnection As OleDbConnection

        Public Sub New()
        End Sub
        Public Sub New(ByVal sql As String, ByVal cnn As OleDbConnection)
            CommandText = sql
            Connection = cnn
        End Sub

        Public Property Connection As OleDbConnection
            Get
                Return mConnection
            End Get
            Set(ByVal value As OleDbConnection)
                mConnection = value
                mCmd.Connection = If(value Is Nothing, Nothing, value.mConn)
            End Set
        End Property
        Public Property CommandText As String
            Get
                Return mCmd.CommandText
            End Get
            Set(ByVal value As String)
                mCmd.CommandText = value
            End Set
        End Property
        ''' <summary>
        ''' Gives the SQLite parameter collection, not the OleDbParameterCollection of the real
        ''' OleDbCommand.
        ''' </summary>
        Public ReadOnly Property Parameters As SQLiteParameterCollection
            Get
                Return mCmd.Parameters
            End Get
        End Property
        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(mCmd.ExecuteReader)
        End Function
    End Class

    Public Class OleDbDataReader
        Private mReader As SQLiteDataReader

        Friend Sub New(ByVal reader As SQLiteDataReader)
            mReader = reader
        End Sub
        Public Function Read() As Boolean
            Return mReader.Read
        End Function
        Public ReadOnly Property HasRows As Boolean
            Get
                Return mReader.HasRows
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return mReader(name)
            End Get
        End Property
        Public Sub Close()
            mReader.Close()
        End Sub
    End Class

End Namespace
