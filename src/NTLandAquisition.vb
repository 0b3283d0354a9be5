' Holds one row of the NT_LandAquisition table in memory and moves it to and from the
' "TCDataSource" connection. Callers set the properties and then call Save. Save inserts a new row
' when the acquisition ID is zero or less, and otherwise updates the row whose LandAcqID matches
' it. GetNTLandAquisitionByID reads a proposal's row into a fresh instance, not into the one it is
' called on, and that instance can then be edited and saved. Insert and update each build their
' SQL text by concatenation and run between BeginTrans and CommitTrans, rolling back and logging
' on any exception.
Option Strict Off
Option Explicit On

Imports System.Text
Imports RALNETEC.DataAccess.clsFunctions
Imports RALNETEC.DataAccess.clsDataAccessFunctions

Public Class NTLandAquisition
    'These functions are added to save the data in land aquisition table

    Private mlProposalID As Long = 0
    ''' <summary>
    ''' Key of the row, stored in the LandAcqID column. Save treats any value above zero as an
    ''' existing row to update, so it must stay zero for a record that has never been inserted.
    ''' </summary>
    Private mlAquisitionID As Long = 0
    ''' <summary>
    ''' The Byte fields are written into the SQL as bare numbers and read back from the matching
    ''' columns, so they carry numeric codes rather than Boolean text.
    ''' </summary>
    Private mbIsAffectedRoadWidening As Byte = 0
    Private mbRoadWideningMap As Byte = 0
    Private mbIsAffectedResrv As Byte = 0
    Private mbReservationMap As Byte = 0
    Private mbIsAcqInitiated As Byte = 0
    Private mbIsLORRETORNameAdded As Byte = 0
    ''' <summary>
    ''' Appended to the SQL text as a plain number, without passing through GetQuote.
    ''' </summary>
    Private mdAcquiredArea As Double = 0.0

    ''' <summary>
    ''' String fields pass through GetQuote before going into the SQL. They start empty rather than
    ''' Nothing, so an unset field is still sent as an empty string.
    ''' </summary>
    Private msRoadWideningOutwardNo As String = ""
    Private msReservationOutwardNo As String = ""
    Private msOutwardNo As String = ""
    Private msPurposeAcqProceed As String = ""
    Private msPresentStage As String = ""
    Private msAwardNo As String = ""
    Private msLandAcqRemarks As String = ""
    Private msCompensationGiven As String = ""
    Private msGBStandingResolutionNo As String = ""
    Private msPossesionOfLand As String = ""

    ''' <summary>
    ''' Every date field starts at the same fixed default, so a record saved without setting a date
    ''' writes that default to the table.
    ''' </summary>
    Private mdAquisitionDate As Date = #1/1/1900#
    Private mdResolutionDate As Date = #1/1/1900#
    Private mdRoadWideningOutwardDate As Date = #1/1/1900#
    Private mdReservationOutwardDate As Date = #1/1/1900#
    Private mdAquisitionProcedureDate As Date = #1/1/1900#

    ''' <summary>
    ''' Set by a successful insert and by the loader from LandAcqID. Setting it by hand to a
    ''' positive value switches Save from insert to update.
    ''' </summary>
    Public Property AquisitionID() As Long
        Get
            AquisitionID = mlAquisitionID
        End Get
        Set(Value As Long)
            mlAquisitionID = Value
        End Set
    End Property
    Public Property ProposalID() As Long
        Get
            ProposalID = mlProposalID
        End Get
        Set(Value As Long)
            mlProposalID = Value
        End Set
    End Property
    Public Property RoadWideningOutwardDate() As Date
        Get
            RoadWideningOutwardDate = mdRoadWideningOutwardDate
        End Get
        Set(Value As Date)
            mdRoadWideningOutwardDate = Value
        End Set
    End Property
    Public Property ReservationOutwardDate() As Date
        Get
            ReservationOutwardDate = mdReservationOutwardDate
        End Get
        Set(Value As Date)
            mdReservationOutwardDate = Value
        End Set
    End Property
    Public Property AquisitionDate() As Date
        Get
            AquisitionDate = mdAquisitionDate
        End Get
        Set(Value As Date)
            mdAquisitionDate = Value
        End Set
    End Property
    Public Property ResolutionDate() As Date
        Get
            ResolutionDate = mdResolutionDate
        End Get
        Set(Value As Date)
            mdResolutionDate = Value
        End Set
    End Property
    Public Property AquisitionProcedureDate() As Date
        Get
            AquisitionProcedureDate = mdAquisitionProcedureDate
        End Get
        Set(Value As Date)
            mdAquisitionProcedureDate = Value
        End Set
    End Property
    Public Property IsAffectedRoadWidening() As Byte
        Get
            IsAffectedRoadWidening = mbIsAffectedRoadWidening
        End Get
        Set(Value As Byte)
            mbIsAffectedRoadWidening = Value
        End Set
    End Property
    Public Property IsAffectedResrv() As Byte
        Get
            IsAffectedResrv = mbIsAffectedResrv
        End Get
        Set(Value As Byte)
            mbIsAffectedResrv = Value
        End Set
    End Property
    Public Property RoadWideningMap() As Byte
        Get
            RoadWideningMap = mbRoadWideningMap
        End Get
        Set(Value As Byte)
            mbRoadWideningMap = Value
        End Set
    End Property
    Public Property ReservationMap() As Byte
        Get
            ReservationMap = mbReservationMap
        End Get
        Set(Value As Byte)
            mbReservationMap = Value
        End Set
    End Property
    Public Property IsAcquisitionInitiated() As Byte
        Get
            IsAcquisitionInitiated = mbIsAcqInitiated
        End Get
        Set(Value As Byte)
            mbIsAcqInitiated = Value
        End Set
    End Property
    Public Property IsLORRETORNameAdded() As Byte
        Get
            IsLORRETORNameAdded = mbIsLORRETORNameAdded
        End Get
        Set(Value As Byte)
            mbIsLORRETORNameAdded = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by the field saved to and loaded from the AcqArea column.
    ''' </summary>
    Public Property AquiredArea() As Double
        Get
            AquiredArea = mdAcquiredArea
        End Get
        Set(Value As Double)
            mdAcquiredArea = Value
        End Set
    End Property
    Public Property GBStandingResolutionNo() As String
        Get
            GBStandingResolutionNo = msGBStandingResolutionNo
        End Get
        Set(Value As String)
            msGBStandingResolutionNo = Value
        End Set
    End Property
    Public Property CompensationGiven() As String
        Get
            CompensationGiven = msCompensationGiven
        End Get
        Set(Value As String)
            msCompensationGiven = Value
        End Set
    End Property
    Public Property PossesionOfLand() As String
        Get
            PossesionOfLand = msPossesionOfLand
        End Get
        Set(Value As String)
            msPossesionOfLand = Value
        End Set
    End Property
    Public Property LandAcqRemarks() As String
        Get
            LandAcqRemarks = msLandAcqRemarks
        End Get
        Set(Value As String)
            msLandAcqRemarks = Value
        End Set
    End Property

    Public Property OutwardNo() As String
        Get
            OutwardNo = msOutwardNo
        End Get
        Set(Value As String)
            msOutwardNo = Value
        End Set
    End Property
    Public Property RoadWideningOutwardNo() As String
        Get
            RoadWideningOutwardNo = msRoadWideningOutwardNo
        End Get
        Set(Value As String)
            msRoadWideningOutwardNo = Value
        End Set
    End Property
    Public Property ReservationOutwardNo() As String
        Get
            ReservationOutwardNo = msReservationOutwardNo
        End Get
        Set(Value As String)
            msReservationOutwardNo = Value
        End Set
    End Property
    Public Property PresentStage() As String
        Get
            PresentStage = msPresentStage
        End Get
        Set(Value As String)
            msPresentStage = Value
        End Set
    End Property
    Public Property AwardNo() As String
        Get
            AwardNo = msAwardNo
        End Get
        Set(Value As String)
            msAwardNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by the field saved to the PurposeAcqProceed column.
    ''' </summary>
    Public Property PurposeOfAquisition() As String
        Get
            PurposeOfAquisition = msPurposeAcqProceed
        End Get
        Set(Value As String)
            msPurposeAcqProceed = Value
        End Set
    End Property


    ''' <summary>
    ''' Inserts the current field values as a new row and returns the ID that AddData gives back. It
    ''' also stores that ID in mlAquisitionID, so a later Save updates this row instead of inserting
    ''' again. On any exception it rolls back, logs, and resets both the return value and the stored
    ''' ID to 0, leaving the object ready to insert again.
    ''' </summary>
    Private Function CreateNTLandAquisition()
        Dim lsSQL As StringBuilder
        lsSQL = New StringBuilder
        ' Stays False if BeginTrans throws, and is the flag handed to both CommitTrans and
        ' RollBackTrans.
        Dim lblnTransStarted As Boolean

        Try
            ' The column list and the VALUES list must stay in the same order, 23 entries each,
            ' while LandAcqID is left out and not supplied here. Adding a column means adding it
            ' to both lists, and also to the UPDATE statement, the SELECT statement and the
            ' loader.
            lsSQL.Append("INSERT INTO NT_LandAquisition").Append("(ProposalID, OutwardNo,").Append("AcqDate, IsAffectedRoadWidening,").Append("RoadWideningMap, RoadWdnOutwardNo,").Append("RoadWdnOutwardDate, IsAffectedResrv,").Append("ReservationMap, ResrvOutwardNo,").Append("ResrvOutwardDate, IsAcqInitiated,").Append("AcqArea, PurposeAcqProceed,").Append("AcqProceedDate, GBStandingResoNo,").Append("ResolutionDate, PresentStage,").Append("AwardNo, CompensationGiven,").Append("PossesionOfLand, IsLORRETORNameAdded,").Append("LandAcqRemarks) ").Append("VALUES (").Append(mlProposalID & ", ").Append(GetQuote(msOutwardNo, False) & ", ").Append(GetQuote(mdAquisitionDate, False) & ", ").Append(mbIsAffectedRoadWidening & ", ").Append(mbRoadWideningMap & ", ").Append(GetQuote(msRoadWideningOutwardNo, False) & ", ").Append(GetQuote(mdRoadWideningOutwardDate, False) & ", ").Append(mbIsAffectedResrv & ", ").Append(mbReservationMap & ", ").Append(GetQuote(msReservationOutwardNo, False) & ", ").Append(GetQuote(mdReservationOutwardDate, False) & ", ").Append(mbIsAcqInitiated & ", ").Append(mdAcquiredArea & ", ").Append(GetQuote(msPurposeAcqProceed, False) & ", ").Append(GetQuote(mdAquisitionProcedureDate, False) & ", ").Append(GetQuote(msGBStandingResolutionNo, False) & ", ").Append(GetQuote(mdResolutionDate, False) & ", ").Append(GetQuote(msPresentStage, False) & ", ").Append(GetQuote(msAwardNo, False) & ", ").Append(GetQuote(msCompensationGiven, False) & ", ").Append(GetQuote(msPossesionOfLand, False) & ", ").Append(mbIsLORRETORNameAdded & ", ").Append(GetQuote(msLandAcqRemarks, False) & ")")

            lblnTransStarted = BeginTrans("TCDataSource")
            ' The returned value is taken as the new row's LandAcqID and kept in the field before
            ' the commit.
            mlAquisitionID = AddData(lsSQL.ToString(), "NT_LandAquisition", "TCDataSource")
            CreateNTLandAquisition = mlAquisitionID
            ' If CommitTrans throws, the handler below resets the ID that was just stored back to
            ' 0.
            CommitTrans(lblnTransStarted, "TCDataSource")
        Catch ex As Exception
            RollBackTrans(lblnTransStarted, "TCDataSource")
            CreateNTLandAquisition = 0
            mlAquisitionID = 0
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTLandAquisition", "CreateNTLandAquisition", ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads the NT_LandAquisition row for plProposalID, narrowed to plAquisitionID when that is
    ''' non-zero, and returns it as a new NTLandAquisition; the instance it is called on is not
    ''' changed. With no matching row it returns an object whose only set field is ProposalID, so
    ''' its AquisitionID is 0 and Save on it inserts. For example, a call for proposal 15 with no
    ''' row gives ProposalID 15 and AquisitionID 0. On an exception it logs and returns Nothing,
    ''' since the return value is never assigned.
    ''' </summary>
    Public Function GetNTLandAquisitionByID(ByVal plProposalID As Long, Optional ByVal plAquisitionID As Long = 0)
        Dim ldtNTAquisitionData As DataTable
        Dim lobjNTLandAquisition As NTLandAquisition
        Dim lsSQL As StringBuilder
        lsSQL = New StringBuilder
        Try

            lsSQL.Append("SELECT LandAcqID, ProposalID, OutwardNo,").Append("AcqDate, IsAffectedRoadWidening,").Append("RoadWideningMap, RoadWdnOutwardNo,").Append("RoadWdnOutwardDate, IsAffectedResrv,").Append("ReservationMap, ResrvOutwardNo,").Append("ResrvOutwardDate, IsAcqInitiated,").Append("AcqArea, PurposeAcqProceed,").Append("AcqProceedDate, GBStandingResoNo,").Append("ResolutionDate, PresentStage,").Append("AwardNo, CompensationGiven,").Append("PossesionOfLand, IsLORRETORNameAdded,").Append("LandAcqRemarks").Append(" FROM NT_LandAquisition").Append(" WHERE ProposalID = ").Append(plProposalID)

            ' With the default 0 only the proposal filter applies. The query has no ORDER BY, so
            ' if several rows share the proposal, the database decides which one comes first.
            If plAquisitionID <> 0 Then
                lsSQL.Append(" AND LandAcqID = ").Append(plAquisitionID)
            End If
            ldtNTAquisitionData = GetData(lsSQL.ToString, "", Nothing, "TCDataSource").Tables(0)
            lobjNTLandAquisition = New NTLandAquisition
            ' Set before the row check, so an empty result still returns an object tied to the
            ' requested proposal.
            lobjNTLandAquisition.ProposalID = plProposalID
            If ldtNTAquisitionData.Rows.Count <> 0 Then
                ' Only the first row is loaded; any others are ignored.
                Initialize_NTLandAquisition(lobjNTLandAquisition, ldtNTAquisitionData.Rows(0))
            End If

            GetNTLandAquisitionByID = lobjNTLandAquisition
        Catch ex As Exception
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTLandAquisition", "GetNTLandAquisitionByID", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies each column of the row into the matching property. Because Option Strict is Off, each
    ''' value is converted implicitly to the property's type. A DBNull in a column makes that
    ''' conversion throw, which GetNTLandAquisitionByID catches and logs, returning Nothing. Several
    ''' property names differ from their columns (AcqArea to AquiredArea, PurposeAcqProceed to
    ''' PurposeOfAquisition, AcqProceedDate to AquisitionProcedureDate), so each new column needs
    ''' its own explicit line here.
    ''' </summary>
    Private Sub Initialize_NTLandAquisition(ByRef pyNTLandAquisition As NTLandAquisition, ByVal pdtNTLandAquisition As DataRow)
        With pyNTLandAquisition
            ' Loading LandAcqID gives the object a positive ID, so a Save after loading updates
            ' rather than inserts.
            .AquisitionID = pdtNTLandAquisition("LandAcqID")
            .ProposalID = pdtNTLandAquisition("ProposalID")
            .OutwardNo = pdtNTLandAquisition("OutwardNo")
            .AquisitionDate = pdtNTLandAquisition("AcqDate")
            .IsAffectedRoadWidening = pdtNTLandAquisition("IsAffectedRoadWidening")
            .RoadWideningMap = pdtNTLandAquisition("RoadWideningMap")
            .RoadWideningOutwardNo = pdtNTLandAquisition("RoadWdnOutwardNo")
            .RoadWideningOutwardDate = pdtNTLandAquisition("RoadWdnOutwardDate")
            .IsAffectedResrv = pdtNTLandAquisition("IsAffectedResrv")
            .ReservationMap = pdtNTLandAquisition("ReservationMap")
            .ReservationOutwardNo = pdtNTLandAquisition("ResrvOutwardNo")
            .ReservationOutwardDate = pdtNTLandAquisition("ResrvOutwardDate")
            .IsAcquisitionInitiated = pdtNTLandAquisition("IsAcqInitiated")
            .AquiredArea = pdtNTLandAquisition("AcqArea")
            .PurposeOfAquisition = pdtNTLandAquisition("PurposeAcqProceed")
            .AquisitionProcedureDate = pdtNTLandAquisition("AcqProceedDate")
            .GBStandingResolutionNo = pdtNTLandAquisition("GBStandingResoNo")
            .ResolutionDate = pdtNTLandAquisition("ResolutionDate")
            .PresentStage = pdtNTLandAquisition("PresentStage")
            .AwardNo = pdtNTLandAquisition("AwardNo")
            .CompensationGiven = pdtNTLandAquisition("CompensationGiven")
            .PossesionOfLand = pdtNTLandAquisition("PossesionOfLand")
            .IsLORRETORNameAdded = pdtNTLandAquisition("IsLORRETORNameAdded")
            .LandAcqRemarks = pdtNTLandAquisition("LandAcqRemarks")
        End With
    End Sub

    ''' <summary>
    ''' Rewrites every column of the row whose LandAcqID equals mlAquisitionID, ProposalID included,
    ''' and returns whatever UpdateData returns. On an exception it rolls back and logs. The return
    ''' value is then left unassigned, so the caller gets Nothing, and mlAquisitionID is not reset.
    ''' </summary>
    Private Function UpdateNTLandAquisition()
        Dim lsSQL As StringBuilder
        Dim lblnTransStarted As Boolean
        lsSQL = New StringBuilder
        Try
            ' Covers the same 23 columns as the insert. LandAcqID appears only in the WHERE
            ' clause, so an update never changes it.
            lsSQL.Append("UPDATE NT_LandAquisition ").Append("SET ProposalID = ").Append(mlProposalID & ", ").Append("OutwardNo = ").Append(GetQuote(msOutwardNo, False) & ", ").Append("AcqDate = ").Append(GetQuote(mdAquisitionDate, False) & ", ").Append("IsAffectedRoadWidening = ").Append(mbIsAffectedRoadWidening & ", ").Append("RoadWideningMap = ").Append(mbRoadWideningMap & ", ").Append("RoadWdnOutwardNo = ").Append(GetQuote(msRoadWideningOutwardNo, False) & ", ").Append("RoadWdnOutwardDate = ").Append(GetQuote(mdRoadWideningOutwardDate, False) & ", ").Append("IsAffectedResrv = ").Append(mbIsAffectedResrv & ", ").Append("ReservationMap = ").Append(mbReservationMap & ", ").Append("ResrvOutwardNo = ").Append(GetQuote(msReservationOutwardNo, False) & ", ").Append("ResrvOutwardDate = ").Append(GetQuote(mdReservationOutwardDate, False) & ", ").Append("IsAcqInitiated = ").Append(mbIsAcqInitiated & ", ").Append("AcqArea = ").Append(mdAcquiredArea & ", ").Append("PurposeAcqProceed = ").Append(GetQuote(msPurposeAcqProceed, False) & ", ").Append("AcqProceedDate = ").Append(GetQuote(mdAquisitionProcedureDate, False) & ", ").Append("GBStandingResoNo = ").Append(GetQuote(msGBStandingResolutionNo, False) & ", ").Append("ResolutionDate = ").Append(GetQuote(mdResolutionDate, False) & ", ").Append("PresentStage = ").Append(GetQuote(msPresentStage, False) & ", ").Append("AwardNo = ").Append(GetQuote(msAwardNo, False) & ", ").Append("CompensationGiven = ").Append(GetQuote(msCompensationGiven, False) & ", ").Append("PossesionOfLand = ").Append(GetQuote(msPossesionOfLand, False) & ", ").Append("IsLORRETORNameAdded = ").Append(mbIsLORRETORNameAdded & ", ").Append("LandAcqRemarks = ").Append(GetQuote(msLandAcqRemarks, False)).Append(" WHERE LandAcqID  = ").Append(mlAquisitionID)
            lblnTransStarted = BeginTrans("TCDataSource")
            UpdateNTLandAquisition = UpdateData(lsSQL.ToString, "TCDataSource")
            CommitTrans(lblnTransStarted, "TCDataSource")
        Catch ex As Exception
            RollBackTrans(lblnTransStarted, "TCDataSource")
            ErrorLog(Today, "RALNETEC.BPAMS.FormTemplates", "NTLandAquisition", "UpdateNTLandAquisition", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses insert or update from mlAquisitionID alone: above zero updates, zero or negative
    ''' inserts. A fresh object, or one whose insert failed, holds 0 and so inserts. One that was
    ''' inserted successfully or loaded from a row updates. Returns the new ID from an insert or the
    ''' UpdateData result from an update.
    ''' </summary>
    Public Function Save()
        If mlAquisitionID > 0 Then
            Save = UpdateNTLandAquisition()
        Else
            Save = CreateNTLandAquisition()
        End If
    End Function


End Class
