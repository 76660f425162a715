Imports System.IO
Imports Com.Fennono.DigitalFilesToolKits
Imports Com.Fennono.DigitalFilesToolKits.DataAcess
Imports Com.Fennono.DigitalFilesToolKits.Entity

''' <summary>
''' 檢測紀錄資料庫：程式啟動後經由 DataAcess.CommonDB 寫入與查詢，以及媒體封裝檔的機關代碼比對
''' </summary>
Public Class LogDatabaseTests
    ''' <summary>
    ''' Showing the main form and pumping pending messages runs the program's start-up. Both tests
    ''' call this first and only then use CommonDB and AppSettings.OrgID. The form is disposed when
    ''' the Using block ends.
    ''' </summary>
    Private Shared Sub StartProgram()
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
        End Using
    End Sub

    <Fact>
    Public Sub RowWrittenIsFoundInsideItsDateRangeOnly()
        StartProgram()
        ' A fresh GUID in the name (32 hex digits with format N) keeps rows left by earlier runs
        ' from matching the queries below.
        Dim name As String = "db_" & Guid.NewGuid().ToString("N") & ".xml"
        ' the form of diFileErrorRecord (F.17:123)
        CommonDB.ExecuteModifyQuery(String.Format("Insert Into Files (FileName,CheckDate,OrgID,ErrorMessage) Values('{0}','{1}',{2},'{3}')", name, "2024/03/15", AppSettings.OrgID, "無錯誤"))
        ' The inserted CheckDate lies inside this month range and before the second query's start,
        ' so only this query finds the row. Both queries also filter on the unique name.
        Dim inside As DataTable = CommonDB.ExecuteSelectQuery("Select * From Files Where FileName='" & name & "' And CheckDate >= #2024/03/01# And CheckDate <= #2024/03/31#")
        Dim outside As DataTable = CommonDB.ExecuteSelectQuery("Select * From Files Where FileName='" & name & "' And CheckDate >= #2024/04/01#")
        Assert.Equal(1, inside.Rows.Count)
        Assert.Equal("無錯誤", inside.Rows(0)("ErrorMessage"))
        Assert.Equal(0, outside.Rows.Count)
    End Sub

    <Fact>
    Public Sub MediaPackageAgencyCodeIsLookedUpInOrgs()
        StartProgram()
        Dim dir As String = NewTempDir()
        ' The first OrgCode in Orgs serves as a code the lookup knows. Rows(0) throws if Orgs has
        ' no rows.
        Dim known As String = CommonDB.ExecuteSelectQuery("Select OrgCode From Orgs").Rows(0)("OrgCode").ToString()
        Dim media As String = Path.Combine(dir, "MEDIA_ENVE.XML")
        File.WriteAllText(media, "<媒體封裝檔><Signature><SignedInfo>" &
                          "<Reference URI=""" & known & "\110=0101=001\110=0101=001=01=001\A1\A1O.XML"" />" &
                          "<Reference URI=""9876543210\110=0101=001\110=0101=001=01=002\A2\A2O.XML"" />" &
                          "</SignedInfo></Signature></媒體封裝檔>")
        Dim xf As New XMLFile(media, False, False)
        Dim errors As String() = xf.檔名錯誤集合.Cast(Of String)().ToArray()
        ' Of the two references only the second, whose first path segment is 9876543210, must be
        ' reported, and its message must name that code.
        Assert.Single(errors)
        Assert.Contains("9876543210", errors(0))
        Assert.Contains("機關代碼非現存機關代碼", errors(0))
    End Sub
End Class
