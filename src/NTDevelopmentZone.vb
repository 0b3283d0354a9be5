Imports System.Text
Imports RALNETEC.DataAccess

Public Class NTDevelopmentZone
    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Key of the header row. Save uses it to choose an update over an insert, and both
    ''' detail-writing methods put it in the ZoneMapID column of every detail row they touch.
    ''' </summary>
    Private mlZoneMapID As Long = 0
    Private msZoneMapRemarks As String = ""

    Public Property ZoneMapID() As Long
        Get
            ZoneMapID = mlZoneMapID
        End Get
        Set(ByVal Value As Long)
            mlZoneMapID = Value
        End Set
    End Property
    Public Property ProposalID() As Long
        Get
            ProposalID = mlProposalID
        End Get
        Set(ByVal Value As Long)
            mlProposalID = Value
        End Set
    End Property
    Public Property ZoneMapRemarks() As String
        Get
            ZoneMapRemarks = msZoneMapRemarks
        End Get
        Set(ByVal Value As String)
            msZoneMapRemarks = Value
        End Set
    End Property
    ''' <summary>
    ''' Inserts a header row and keeps the ID that AddData returns in mlZoneMapID. Detail rows
    ''' written afterwards by this object are linked to that ID. On failure it rolls back, resets
    ''' the ID to 0 and returns 0.
    ''' </summary>
    Private Function CreateNTDevelopmentZoneHead()
        Dim lsSQL As New StringBuilder
        Dim lblnTransOn As Boolean
        Try
            lsSQL.Append("INSERT INTO NT_DevelopmentZoneHead").Append( _
                         "(ProposalID, ZoneMapRemarks) ").Append(
                         "VALUES (" & mlProposalID & ", ").Append(
                         clsFunctions.GetQuote(msZoneMapRemarks, False) & ")")
            lblnTransOn = clsDataAccessFunctions.BeginTrans("TCDataSource")
            mlZoneMapID = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_DevelopmentZoneHead", "TCDataSource")
            CreateNTDevelopmentZoneHead = mlZoneMapID
            clsDataAccessFunctions.CommitTrans(lblnTransOn, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lblnTransOn, "TCDataSource")
            CreateNTDevelopmentZoneHead = 0
            mlZoneMapID = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentZone", "CreateNTDevelopmentZoneHead", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns a new NTDevelopmentZone filled from the first header row for the proposal,
    ''' optionally also matching plZoneMapID, or a blank one with only ProposalID set. The returned
    ''' object, not the one called on, carries the ZoneMapID that the detail methods use. Errors are
    ''' logged and the result is Nothing.
    ''' </summary>
    Public Function GetNTDevelopmentZoneHeadByID(ByVal plProposalID As Long, Optional ByVal plZoneMapID As Long = 0)
        Dim lsSQL As New StringBuilder
        Dim lyNTDevelopmentZone As NTDevelopmentZone
        Try
            lsSQL.Append("SELECT ZoneMapID, ProposalID, ZoneMapRemarks ").Append( _
            "FROM NT_DevelopmentZoneHead ").Append( _
            "WHERE ProposalID = ").Append(plProposalID)
            If plZoneMapID <> 0 Then
                lsSQL.Append(" AND ZoneMapID = ").Append(plZoneMapID)
            End If
            Dim dtTable As DataTable = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            lyNTDevelopmentZone = New NTDevelopmentZone
            lyNTDevelopmentZone.ProposalID = plProposalID
            If dtTable.Rows.Count <> 0 Then
                Initialise_NTDevelopmentZoneHead(lyNTDevelopmentZone, dtTable.Rows(0))
            End If
            GetNTDevelopmentZoneHeadByID = lyNTDevelopmentZone
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentZone", "GetNTDevelopmentZoneHeadByID", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' CLng and CStr throw on DBNull, so a NULL remark or key makes the header lookup log the error
    ''' and return Nothing.
    ''' </summary>
    Private Sub Initialise_NTDevelopmentZoneHead(ByRef pyNTDevelopmentZone As NTDevelopmentZone, ByVal pdtNTDevelopmentZone As DataRow)
        With pyNTDevelopmentZone
            .ZoneMapID = CLng(pdtNTDevelopmentZone("ZoneMapID"))
            .ProposalID = CLng(pdtNTDevelopmentZone("ProposalID"))
            .ZoneMapRemarks = CStr(pdtNTDevelopmentZone("ZoneMapRemarks"))
        End With
    End Sub
    ''' <summary>
    ''' Rewrites ProposalID and the remarks of the header keyed by mlZoneMapID and returns
    ''' UpdateData's result. On an exception it rolls back and logs, and the unassigned return value
    ''' comes back as Nothing.
    ''' </summary>
    Private Function UpdateNTDevelopmentZoneHead()
        Dim lsSQL As New StringBuilder
        Dim lblnTransOn As Boolean
        Try
            lsSQL.Append("UPDATE NT_DevelopmentZoneHead ").Append( _
                         "SET ProposalID = ").Append(mlProposalID & ", ").Append(
                         "ZoneMapRemarks = ").Append(clsFunctions.GetQuote(msZoneMapRemarks, False)).Append(" WHERE ZoneMapID = ").Append(mlZoneMapID)
            lblnTransOn = clsDataAccessFunctions.BeginTrans("TCDataSource")
            UpdateNTDevelopmentZoneHead = clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lblnTransOn, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lblnTransOn, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentZone", "UpdateNTDevelopmentZoneHead", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Save covers the header only; detail rows are written through their own methods below.
    ''' Example: a blank header inserts, and if AddData returns 9, later Saves update header 9.
    ''' </summary>
    Public Function Save()
        If mlZoneMapID > 0 Then
            Return UpdateNTDevelopmentZoneHead()
        Else
            Return CreateNTDevelopmentZoneHead()
        End If
    End Function
    ''' <summary>
    ''' Returns every detail row for the given header ID as a raw DataTable, in whatever order the
    ''' database yields, without mapping the rows to objects. The instance's own mlZoneMapID is not
    ''' used here. An empty table means no details, while Nothing means the query failed and was
    ''' logged.
    ''' </summary>
    Public Function GetNTDevelopmentZoneDetailsByID(ByVal plZoneMapID As Long) As DataTable
        Dim lsSQL As New StringBuilder
        Try
            lsSQL.Append("SELECT ZoneMapID, DemarcationID,").Append( _
            "OutwardNo, OutwardDate,").Append( _
            "RoadWideningEffect, ZoneMapDetails ").Append( _
            "FROM NT_DevelopmentZoneDetails").Append(
            " WHERE ZoneMapID = ").Append(plZoneMapID)
            Dim dtTable As DataTable = clsDataAccessFunctions.GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            Return dtTable
        Catch ex As Exception
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentZone", "GetNTDevelopmentZoneDetailsByID", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds one detail row under this object's current mlZoneMapID and returns AddData's result
    ''' without keeping it in any field. If mlZoneMapID is still 0 the row is written with ZoneMapID
    ''' 0. RoadWideningEffect is written as its numeric value, from 0 to 255.
    ''' </summary>
    Public Function CreateNTDevelopmentZoneDetails(ByVal DemarcationID As Long, ByVal OutwardNo As String, ByVal OutwardDate As Date, ByVal RoadWideningEffect As Byte, ByVal ZoneMapDetails As String)
        Dim lsSQL As New StringBuilder
        Dim lblnTransOn As Boolean
        Try
            lsSQL.Append("INSERT INTO NT_DevelopmentZoneDetails").Append( _
            "(ZoneMapID, DemarcationID,").Append( _
            "OutwardNo, OutwardDate,").Append( _
            "RoadWideningEffect, ZoneMapDetails) ").Append( _
            "VALUES(").Append(mlZoneMapID & ", ").Append( _
            DemarcationID & ", ").Append( _
            clsFunctions.GetQuote(OutwardNo, False) & ", ").Append( _
            clsFunctions.GetQuote(OutwardDate, False) & ", ").Append( _
            RoadWideningEffect & ", ").Append( _
            clsFunctions.GetQuote(ZoneMapDetails, False) & ")")
            lblnTransOn = clsDataAccessFunctions.BeginTrans("TCDataSource")
            CreateNTDevelopmentZoneDetails = clsDataAccessFunctions.AddData(lsSQL.ToString, "NT_DevelopmentZoneDetails", "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lblnTransOn, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lblnTransOn, "TCDataSource")
            CreateNTDevelopmentZoneDetails = 0
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentZone", "CreateNTDevelopmentZoneDetails", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Updates the detail row identified by this object's mlZoneMapID together with the given
    ''' DemarcationID. That pair is the match key, so neither column is changed. The function never
    ''' assigns a return value, so it returns Nothing whether or not the update worked, and a
    ''' failure shows only in the error log.
    ''' </summary>
    Public Function UpdateNTDevelopmentZoneDetails(ByVal DemarcationID As Long, ByVal OutwardNo As String, ByVal OutwardDate As Date, ByVal RoadWideningEffect As Byte, ByVal ZoneMapDetails As String)
        Dim lsSQL As New StringBuilder
        Dim lblnTransOn As Boolean
        Try
            lsSQL.Append("UPDATE NT_DevelopmentZoneDetails ").Append( _
                    "SET OutwardNo = ").Append(clsFunctions.GetQuote(OutwardNo, False) & ", ").Append(
                    "OutwardDate = ").Append(clsFunctions.GetQuote(OutwardDate, False) & ", ").Append(
                    "RoadWideningEffect = ").Append(RoadWideningEffect & ", ").Append(
                    "ZoneMapDetails = ").Append(clsFunctions.GetQuote(ZoneMapDetails, False)).Append(
                    " WHERE ZoneMapID = ").Append(mlZoneMapID).Append(" AND DemarcationID = ").Append(DemarcationID)
            lblnTransOn = clsDataAccessFunctions.BeginTrans("TCDataSource")
            clsDataAccessFunctions.UpdateData(lsSQL.ToString, "TCDataSource")
            clsDataAccessFunctions.CommitTrans(lblnTransOn, "TCDataSource")
        Catch ex As Exception
            clsDataAccessFunctions.RollBackTrans(lblnTransOn, "TCDataSource")
            clsFunctions.ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTDevelopmentZone", "UpdateNTDevelopmentZoneDetails", ex.Message)
        End Try
    End Function
End Class
