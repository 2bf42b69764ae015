' Keeps a SQL Server table that maps local product ids to matched Aumet products, and creates or
' extends that table on first use. Open is the only way connections are made: it runs the
' idempotent schema script once per process, guarded by the shared ready flag, then hands back an
' open connection that the caller disposes. Load reads mappings in bulk. Save upserts the match
' columns. SaveFull calls Save and then fills the barcode, alternatives and raw columns on the
' same row. Remove deletes a row so that the product is resolved again.
Imports System.Data.SqlClient
Imports Newtonsoft.Json

''' <summary>
''' Persistent ProductID → Aumet product mapping in the main DB. Populated lazily as
''' ProductIDs are resolved.
''' </summary>
Public NotInheritable Class AumetProductMapStore
    Private Sub New()
    End Sub

    Private Const Table As String = "dbo.FenvizoAumetProductMap"
    ''' <summary>
    ''' Set only after every schema statement succeeds, so a failure leaves it False and the next
    ''' Open retries the whole script.
    ''' </summary>
    Private Shared ready As Boolean = False

    Friend Shared Function Open() As SqlConnection
        Dim cn As New SqlConnection(ModCS.cs)
        cn.Open()
        ' Once the schema is in place, this skips all DDL; the caller owns the returned connection
        ' either way.
        If ready Then Return cn
        ' Each statement checks for existence first, so rerunning it is harmless. Order matters:
        ' the table must exist before columns are added or the index is created. The ALTERs bring
        ' tables created without those columns up to date.
        Dim ddl As String() = {
            "IF OBJECT_ID(N'" & Table & "',N'U') IS NULL CREATE TABLE " & Table & " (ProductID INT NOT NULL PRIMARY KEY, AumetProductID NVARCHAR(50) NOT NULL, AumetName NVARCHAR(250) NULL, AumetPrice DECIMAL(18,4) NULL, MatchState NVARCHAR(20) NOT NULL, Score DECIMAL(9,4) NULL, Method NVARCHAR(30) NULL, UpdatedAt DATETIME NOT NULL CONSTRAINT DF_CodnaAumetProductMap_UpdatedAt DEFAULT(GETDATE()));",
            "IF COL_LENGTH('" & Table & "','AumetBarcode') IS NULL ALTER TABLE " & Table & " ADD AumetBarcode NVARCHAR(50) NULL;",
            "IF COL_LENGTH('" & Table & "','Alternatives') IS NULL ALTER TABLE " & Table & " ADD Alternatives NVARCHAR(MAX) NULL;",
            "IF COL_LENGTH('" & Table & "','AumetRaw') IS NULL ALTER TABLE " & Table & " ADD AumetRaw NVARCHAR(MAX) NULL;",
            "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name='IX_CodnaAumetProductMap_Aumet' AND object_id=OBJECT_ID(N'" & Table & "')) CREATE INDEX IX_CodnaAumetProductMap_Aumet ON " & Table & "(AumetProductID);"
        }
        For Each sql As String In ddl
            Using c As New SqlCommand(sql, cn) : c.ExecuteNonQuery() : End Using
        Next
        ready = True
        Return cn
    End Function

    ''' <summary>Loads all known mappings for the given ProductIDs (bulk, one query per 500 ids).</summary>
    Public Shared Function Load(productIds As IEnumerable(Of Integer)) As Dictionary(Of Integer, AumetMatchResult)
        Dim result As New Dictionary(Of Integer, AumetMatchResult)()
        ' Non-positive ids are dropped and duplicates removed; an empty list returns an empty
        ' dictionary without opening a connection.
        Dim ids = productIds.Where(Function(id) id > 0).Distinct().ToList()
        If ids.Count = 0 Then Return result

        Using cn = Open()
            ' Ids are batched 500 per query. For example, 1,201 ids give i = 0, 500 and 1000, with
            ' batches of 500, 500 and 201. Integers formatted with the invariant culture put only
            ' digits and commas into the IN list.
            For i = 0 To ids.Count - 1 Step 500
                Dim chunk = String.Join(",", ids.Skip(i).Take(500).Select(Function(id) id.ToString(System.Globalization.CultureInfo.InvariantCulture)))
                Using c As New SqlCommand("SELECT ProductID, AumetProductID, AumetName, AumetPrice, MatchState, Score, Method, UpdatedAt FROM " & Table & " WHERE ProductID IN (" & chunk & ")", cn)
                    Using r = c.ExecuteReader()
                        While r.Read()
                            Dim state As String = Convert.ToString(r("MatchState"))
                            ' Ids with no stored row are simply absent from the result. A NULL
                            ' price becomes Nothing, a NULL score becomes 0, and NULL text becomes
                            ' an empty string. Barcode, alternatives and raw JSON are not read.
                            result(CInt(r("ProductID"))) = New AumetMatchResult() With {
                                .State = state,
                                .ProductId = Convert.ToString(r("AumetProductID")),
                                .ProductName = Convert.ToString(r("AumetName")),
                                .ProductPrice = If(IsDBNull(r("AumetPrice")), CType(Nothing, Decimal?), CDec(r("AumetPrice"))),
                                .Score = If(IsDBNull(r("Score")), 0R, CDbl(r("Score"))),
                                .Method = Convert.ToString(r("Method"))
                            }
                        End While
                    End Using
                End Using
            Next
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Saves the full result of a single lookup: the match plus the actual Aumet barcode, the
    ''' ranked alternatives and the raw response. The barcode/raw columns are added by Open when
    ''' an older table lacks them.
    ''' </summary>
    Public Shared Sub SaveFull(productId As Integer, match As AumetMatchResult, aumetBarcode As String, rawJson As String)
        ' Save must run first so the row exists; otherwise the UPDATE below matches zero rows and
        ' stores nothing.
        Save(productId, match)
        Using cn = Open()
            Using c As New SqlCommand("UPDATE " & Table & " SET AumetBarcode=@b, Alternatives=@a, AumetRaw=@r WHERE ProductID=@id", cn)
                c.Parameters.AddWithValue("@id", productId)
                c.Parameters.AddWithValue("@b", If(String.IsNullOrEmpty(aumetBarcode), CObj(DBNull.Value), Clip(aumetBarcode, 50)))
                ' Alternatives are stored as JSON text, and a missing or empty list is stored as
                ' NULL.
                c.Parameters.AddWithValue("@a", If(match.Alternatives Is Nothing OrElse match.Alternatives.Count = 0, CObj(DBNull.Value), JsonConvert.SerializeObject(match.Alternatives)))
                c.Parameters.AddWithValue("@r", If(String.IsNullOrEmpty(rawJson), CObj(DBNull.Value), rawJson))
                c.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' "Link manually": discards the cached mapping of a product, so that it is looked up
    ''' again from scratch.
    ''' </summary>
    Public Shared Sub Remove(productId As Integer)
        ' With the row gone, Load omits this product, so its next lookup starts as unknown.
        Using cn = Open()
            Using c As New SqlCommand("DELETE FROM " & Table & " WHERE ProductID=@id", cn)
                c.Parameters.AddWithValue("@id", productId)
                c.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Shared Sub Save(productId As Integer, match As AumetMatchResult)
        ' An invalid id or a missing match is ignored without error.
        If productId <= 0 OrElse match Is Nothing Then Return
        Using cn = Open()
            ' The MERGE is keyed on ProductID. Existing rows have every match column overwritten
            ' and UpdatedAt refreshed, while new rows take UpdatedAt from the column default.
            ' Barcode, Alternatives and AumetRaw are left as they were.
            Using c As New SqlCommand("MERGE " & Table & " AS t USING (SELECT @id AS ProductID) AS s ON t.ProductID = s.ProductID " &
                "WHEN MATCHED THEN UPDATE SET AumetProductID=@aid, AumetName=@name, AumetPrice=@price, MatchState=@state, Score=@score, Method=@method, UpdatedAt=GETDATE() " &
                "WHEN NOT MATCHED THEN INSERT (ProductID, AumetProductID, AumetName, AumetPrice, MatchState, Score, Method) VALUES (@id, @aid, @name, @price, @state, @score, @method);", cn)
                c.Parameters.AddWithValue("@id", productId)
                c.Parameters.AddWithValue("@aid", If(match.ProductId, ""))
                c.Parameters.AddWithValue("@name", Clip(If(match.ProductName, ""), 250))
                c.Parameters.AddWithValue("@price", If(match.ProductPrice.HasValue, CObj(match.ProductPrice.Value), DBNull.Value))
                c.Parameters.AddWithValue("@state", match.State)
                ' Rounded to fit DECIMAL(9,4); for example, 0.87654321 is stored as 0.8765.
                c.Parameters.AddWithValue("@score", CDec(Math.Round(match.Score, 4)))
                c.Parameters.AddWithValue("@method", Clip(If(match.Method, ""), 30))
                c.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Expects a non-null value, since callers coalesce first, and keeps the first max characters;
    ''' for example, a 260-character name is cut to 250.
    ''' </summary>
    Private Shared Function Clip(value As String, max As Integer) As String
        Return If(value.Length > max, value.Substring(0, max), value)
    End Function

End Class
