Imports System.Runtime.InteropServices
Imports Galtarix.DBCopy
Imports Galtarix.IKdoLib
Imports Galtarix.ObroVia
Imports Galtarix.RENLETEC.ACLicClnt
Imports Xunit

''' <summary>
''' DatabaseMove of the system database and the statistics move, as the database and statistics
''' tabs run them (frmDataArchitecture): the licence check stays in force, so only the move to the
''' product's own instance goes through.
''' </summary>
Public Class MoveTests

    Private ReadOnly m_oMessages As New List(Of String)
    Private ReadOnly m_oWarnings As New List(Of String)
    Private m_strCancelAt As String

    Private Sub OnStatus(ByVal strMsg As String, ByRef bCancel As Boolean)
        m_oMessages.Add(strMsg)
        bCancel = m_strCancelAt IsNot Nothing AndAlso strMsg.Contains(m_strCancelAt)
    End Sub

    Private Function NewMove() As DatabaseMove
        Dim oMove As New DatabaseMove()
        AddHandler oMove.Status, AddressOf OnStatus
        AddHandler oMove.Warning, Sub(s) m_oWarnings.Add(s)
        Return oMove
    End Function

    <Fact>
    Public Sub Move_ToTheProductsInstance_CopiesEveryTable_ReportsEachStep_AndSwitchesTheConfiguration()
        Dim strDatabase As String = CreateCaptureDatabase()
        AddBatches()
        Dim oMove As DatabaseMove = NewMove()
        Dim oTransaction As New KdoMoveTransaction()
        oTransaction.InitializeACSystem()
        oMove.HasEnterpriseLicense = False
        oMove.Move(oTransaction)

        Assert.Contains("Copying BatchCatalog.", m_oMessages)
        Assert.Contains("Copying StatsBatch.", m_oMessages)
        Assert.Empty(m_oWarnings)
        Dim oConfig As New DorvolinConfig()
        Assert.True(oConfig.IsAscentCaptureInstance)
        Assert.Equal(StandardName, oConfig.DatabaseServer)
        Assert.Equal(strDatabase, oConfig.DatabaseName)
        ' The configured database is now the copy on the product's instance.
        Using oCatalog As New BatchCatDbClientRtc()
            Assert.Equal(2, oCatalog.GetBatchCount())
        End Using
        Assert.Equal(2, CountIn("StatsFormType"))
        Assert.Equal(7, CountIn("Process"))

        ' A second move there finds the catalog and is refused with 4015.
        Dim oAgain As New KdoMoveTransaction()
        oAgain.InitializeACSystem()
        Dim oRefused As COMException = Assert.Throws(Of COMException)(Sub() NewMove().Move(oAgain))
        Assert.Equal(KdoErrors.DatabaseExists, oRefused.ErrorCode And &HFFFF)
    End Sub

    <Fact>
    Public Sub Move_CanceledFromStatus_LeavesTheConfigurationAndTheTargetEmpty()
        Dim strDatabase As String = CreateCaptureDatabase()
        AddBatches()
        m_strCancelAt = "BatchCatalog"
        Dim oTransaction As New KdoMoveTransaction()
        oTransaction.InitializeACSystem()
        Dim oCanceled As COMException = Assert.Throws(Of COMException)(Sub() NewMove().Move(oTransaction))
        Assert.Equal(KdoErrors.UserCanceled, oCanceled.ErrorCode And &HFFFF)

        Assert.False(New DorvolinConfig().IsAscentCaptureInstance)
        Assert.Equal(ServerName, New DorvolinConfig().DatabaseServer)
        ' What was copied before the cancel is rolled back: the target holds the schema and no rows.
        Dim oTarget As New KdoMoveTransaction()
        oTarget.InitializeExistingSqlServer(StandardName, strDatabase, True, User, MsdePassword)
        Using oDb As KdoDatabase = oTarget.OpenTarget()
            Assert.Equal(0, Count(oDb, "KGlobal"))
            Assert.Equal(0, Count(oDb, "BatchCatalog"))
        End Using
    End Sub

    <Fact>
    Public Sub Move_ToADatabaseOfTheCustomer_IsRefusedWithoutTheEnterpriseLicence()
        CreateCaptureDatabase()
        Dim oMove As DatabaseMove = NewMove()
        ' The caller's own check said yes, but the licence server does not.
        oMove.HasEnterpriseLicense = True
        Assert.False(oMove.HasEnterpriseLicense)
        Dim oTransaction As New KdoMoveTransaction()
        oTransaction.InitializeSqlServer(ServerName, UniqueName("Target"), True, User, Password)
        Assert.Throws(Of LicClientException)(Sub() oMove.Move(oTransaction))
        Assert.Empty(m_oMessages)
        Assert.Equal(ServerName, New DorvolinConfig().DatabaseServer)
    End Sub

    <Fact>
    Public Sub StatsMove_ToASeparateDatabase_IsRefusedWithoutTheEnterpriseLicence()
        CreateCaptureDatabase()
        Dim oStatsMove As New KdoStatsMoveTransaction()
        oStatsMove.InitializeSqlServer(ServerName, UniqueName("Stats"), True, User, Password)
        oStatsMove.HasEnterpriseLicense = True
        Assert.Throws(Of LicClientException)(Function() oStatsMove.Begin())
        oStatsMove.Rollback()
        Assert.False(New DorvolinConfig().StatsUseSeparateDB)
    End Sub

End Class
