Imports Oracle.DataAccess.Client

Namespace Global.clsCommDB
    ''' <summary>
    ''' マスタークラス共通: the company's rows of one master, loaded into the DataTable the
    ''' caller hands in (its key columns already added).
    ''' </summary>
    Public MustInherit Class mclsMaster
        ''' <summary>
        ''' Connection for fncSQL_DataTable_Index_Get and fncTANTO_Check. The caller sets it and
        ''' opens it before either is called, because ExecuteReader needs an open connection.
        ''' </summary>
        Public mcnnMate As OracleConnection
        Public mobjcommDB As mclsCommDB
        ''' <summary>
        ''' Company number bound to the :KAISYA placeholder, which every query in this class and its
        ''' subclasses contains.
        ''' </summary>
        Public mintKAISYA As Integer
        ''' <summary>
        ''' Fixed by each subclass's constructor. It must contain exactly one placeholder, :KAISYA,
        ''' because that is the only parameter fncSQL_DataTable_Index_Get adds.
        ''' </summary>
        Private ReadOnly mstrSQL As String

        Protected Sub New(ByVal strSQL As String)
            mstrSQL = strSQL
        End Sub

        ''' <summary>
        ''' Runs the subclass's query for company mintKAISYA and loads the rows into dt. If dt has
        ''' key columns, a row whose key is already in dt updates that row instead of adding a
        ''' second one. Any exception, such as a closed connection or a SQL error, is swallowed, and
        ''' the function returns False with no detail kept.
        ''' </summary>
        Public Function fncSQL_DataTable_Index_Get(ByVal dt As DataTable) As Boolean
            Try
                Using cmd As New OracleCommand(mstrSQL, mcnnMate)
                    ' ODP.NET binds parameters by position unless BindByName is set, so parameters
                    ' are added in the order their placeholders appear in the SQL.
                    cmd.Parameters.Add("KAISYA", mintKAISYA)
                    dt.Load(cmd.ExecuteReader())
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class
End Namespace

Namespace Global.clsTENPO
    ''' <summary>店舗マスター</summary>
    Public Class mclsTENPO
        Inherits clsCommDB.mclsMaster
        Public Sub New()
            MyBase.New("SELECT CD, NAME FROM TENPO WHERE KAISYA = :KAISYA")
        End Sub
    End Class
End Namespace

Namespace Global.clsBUNRI
    ''' <summary>分類マスター</summary>
    Public Class mclsBUNRI
        Inherits clsCommDB.mclsMaster
        Public Sub New()
            MyBase.New("SELECT CD, NAME FROM BUNRI WHERE KAISYA = :KAISYA")
        End Sub
    End Class
End Namespace

Namespace Global.clsSNAME
    ''' <summary>名称マスター (Main, Sub)</summary>
    Public Class mclsSNAME
        Inherits clsCommDB.mclsMaster
        Public Sub New()
            MyBase.New("SELECT MAIN, SUB, NAME FROM SNAME WHERE KAISYA = :KAISYA")
        End Sub
    End Class
End Namespace

Namespace Global.clsSYSTM
    ''' <summary>システムマスター</summary>
    Public Class mclsSYSTM
        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
    End Class
End Namespace

Namespace Global.clsTANTO_KC
    ''' <summary>担当者マスター</summary>
    Public Class mclsTANTO_KC
        Inherits clsCommDB.mclsMaster
        Public mlngCD As Long
        Public mstrTANTO_Name As String = ""
        Public mintPassWord As Integer
        Public mintLevel As Integer
        Public mbln有効(13) As Boolean

        Public Sub New()
            MyBase.New("SELECT CD, NAME FROM TANTO WHERE KAISYA = :KAISYA")
        End Sub

        ''' <summary>mintKAISYA と mlngCD の担当者。見つからなければ False。</summary>
        Public Function fncTANTO_Check() As Boolean
            ' Reset first, so that a failed lookup leaves an empty name and zero values rather
            ' than the previous operator's.
            mstrTANTO_Name = ""
            mintPassWord = 0
            mintLevel = 0
            Using cmd As New OracleCommand("SELECT NAME, PASSWD, TANTO_LV FROM TANTO WHERE KAISYA = :KAISYA AND CD = :CD", mcnnMate)
                cmd.Parameters.Add("KAISYA", mintKAISYA)
                ' Added after KAISYA to match the placeholder order in the SQL, since binding is
                ' positional.
                cmd.Parameters.Add("CD", mlngCD)
                Using dr As OracleDataReader = cmd.ExecuteReader()
                    ' No matching row gives False with the reset values. The Using blocks dispose
                    ' the reader and command on this early Return.
                    If Not dr.Read() Then Return False
                    mstrTANTO_Name = dr("NAME").ToString()
                    ' The column value is converted implicitly to Integer. A null PASSWD or
                    ' TANTO_LV throws here, and nothing in this function catches it.
                    mintPassWord = dr("PASSWD")
                    mintLevel = dr("TANTO_LV")
                End Using
            End Using
            Return True
        End Function
    End Class
End Namespace
