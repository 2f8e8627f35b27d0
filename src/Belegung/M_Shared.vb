' Wraps workplace-occupancy rows in a typed reader (FM_BelegRow) and provides module-level
' functions that read and change those rows, their rooms, departments and area assignments through
' a TORTERIODataSource. Occupancy rows live in T_FM_BELEGPERS, keyed by ROW_ID and placed by
' RAUMNR, DESK and VERSION_ID. Room records live in T_FM_BELEGPERS_RAUM, and room capacity comes
' from T_FM_RAUMTYP. Many functions use the same connection pattern: they note the connection
' state, open the connection if needed, and close it afterwards only if it was closed at the
' start, so a connection the caller opened stays open. Most functions catch their own exceptions
' and return a sentinel (False, -1, 0 or Nothing) instead of throwing. APDeleteHighLevel is the
' main entry point for removing a person, and it chooses between delete, move, copy and free
' depending on the room and on desk sharing.
Option Strict Off
Option Explicit On 

Imports System.Data.OleDb
Imports TORTERIO.Oracle
Imports MIBENIX.Base.Init
Imports System.Data.SqlClient
Imports MIBENIX.Base.Security
Imports TORTERIO.XMLStructure
Imports TORTERIO.BLL
Imports MIBENIX.Base.BaseObjects
Imports MIBENIX.Base.Application
Imports MIBENIX.Base.AppObjects
Imports MIBENIX.Base.FuncLib

Namespace Belegung
Module M_Shared

	''' <summary>
	''' Read-only typed view of one T_FM_BELEGPERS row; each property casts its column directly, so
	''' a DBNull in an Integer, String or Boolean column throws InvalidCastException when read.
	''' </summary>
	Public Class FM_BelegRow
		''' <summary>
		''' The wrapped row, kept as a reference, so reads reflect any later edits to that DataRow.
		''' </summary>
		Private m_Row As DataRow

		Public Sub New(ByVal dr As DataRow)
			Me.m_Row = dr
		End Sub
		''' <summary>
		''' Version of the occupancy plan this row belongs to; APCheckRoomIsDeskSharing,
		''' APDeleteComplete and RoomDeleteComplete filter on it together with RaumNr.
		''' </summary>
		Public ReadOnly Property VersionId() As Integer
			Get
				Return CType(Me.m_Row("VERSION_ID"), Integer)
			End Get
		End Property
		Public ReadOnly Property AbtId() As Integer
			Get
				Return CType(Me.m_Row("ABT_ID"), Integer)
			End Get
		End Property
		Public ReadOnly Property PNR() As String
			Get
				Return CType(Me.m_Row("PNR"), String)
			End Get
		End Property
		Public ReadOnly Property DVERNR() As String
			Get
				Return CType(Me.m_Row("DVERNR"), String)
			End Get
		End Property
		Public ReadOnly Property IDENT() As String
			Get
				Return CType(Me.m_Row("IDENT"), String)
			End Get
		End Property
		Public ReadOnly Property APFrei() As Boolean
			Get
				Return CType(Me.m_Row("APFREI"), Boolean)
			End Get
		End Property
		Public ReadOnly Property UAbteilung() As String
			Get
				Return CType(Me.m_Row("UABTEILUNG"), String)
			End Get
		End Property
		Public ReadOnly Property Funktion() As String
			Get
				Return CType(Me.m_Row("FUNKTION"), String)
			End Get
		End Property
		Public ReadOnly Property Bemerkung() As String
			Get
				Return CType(Me.m_Row("BEMERKUNG"), String)
			End Get
		End Property
		''' <summary>
		''' Room number; APDeleteHighLevel treats 0 as a person held only in the department, with no
		''' room.
		''' </summary>
		Public ReadOnly Property RaumNr() As Integer
			Get
				Return CType(Me.m_Row("RAUMNR"), Integer)
			End Get
		End Property
		''' <summary>
		''' Desk number inside the room; several rows with the same RaumNr, Desk and VersionId mean
		''' the desk is shared (see APCheckRoomIsDeskSharing).
		''' </summary>
		Public ReadOnly Property Desk() As Integer
			Get
				Return CType(Me.m_Row("DESK"), Integer)
			End Get
		End Property
		Public ReadOnly Property FNAM() As String
			Get
				Return CType(Me.m_Row("FNAM"), String)
			End Get
		End Property
		Public ReadOnly Property VNAM() As String
			Get
				Return CType(Me.m_Row("VNAM"), String)
			End Get
		End Property
		Public ReadOnly Property IPA_PNR() As String
			Get
				Return CType(Me.m_Row("IPA_PNR"), String)
			End Get
		End Property
		Public ReadOnly Property IPA_DVERNR() As String
			Get
				Return CType(Me.m_Row("IPA_DVERNR"), String)
			End Get
		End Property
		Public ReadOnly Property IPA_DSTNRK() As String
			Get
				Return CType(Me.m_Row("IPA_DSTNRK"), String)
			End Get
		End Property
		Public ReadOnly Property IPA_DSTNRZK() As String
			Get
				Return CType(Me.m_Row("IPA_DSTNRZK"), String)
			End Get
		End Property
		Public ReadOnly Property RKV_ID() As String
			Get
				Return CType(Me.m_Row("RKV_ID"), String)
			End Get
		End Property
		Public ReadOnly Property RKV_Len() As Integer
			Get
				Return CType(Me.m_Row("RKV_LEN"), Integer)
			End Get
		End Property
		''' <summary>
		''' Primary key used by the single-row functions (APMakeFree, APDelete, APCopy2Room,
		''' APMove2Room).
		''' </summary>
		Public ReadOnly Property RowId() As Integer
			Get
				Return CType(Me.m_Row("ROW_ID"), Integer)
			End Get
		End Property
		Public ReadOnly Property CRUID() As Integer
			Get
				Return CType(Me.m_Row("CRUID"), Integer)
			End Get
		End Property
		Public ReadOnly Property CRDAT() As Integer
			Get
				Return CType(Me.m_Row("CRDAT"), Integer)
			End Get
		End Property
		Public ReadOnly Property CHUID() As Integer
			Get
				Return CType(Me.m_Row("CHUID"), Integer)
			End Get
		End Property
		Public ReadOnly Property CHDAT() As Integer
			Get
				Return CType(Me.m_Row("CHDAT"), Integer)
			End Get
		End Property

		''' <summary>
		''' Position key passed to FMBelegungLayer.DeleteAPPosition; unlike the other properties it
		''' reads through FMCommon.CheckDBNull into a nullable Guid.
		''' </summary>
		Public ReadOnly Property PosUid As Guid?
			Get
				Return FMCommon.CheckDBNull(Of Guid?)(m_Row("Pos_uid"))
			End Get
		End Property

	End Class

#Region "AP-Verwaltung"

	''' <summary>
	''' Mach's zum erschaffen von leeren Arbeitsplätzen
	''' </summary>
	''' <remarks>Gibt True zurück, wenn der Arbeitsplatz freigegeben wurde
	''' </remarks>
	Public Function APMakeFree(ByVal dsixfms As TORTERIODataSource, ByVal RowId As Integer) As Boolean
		' Turns the row into an empty workplace: APFREI is set, FUNKTION and BEMERKUNG are cleared
		' and the change stamp is updated, while RAUMNR and DESK stay, so the desk remains in the
		' room.
		Try
			' Remembering the starting state lets the method close only a connection it opened
			' itself; the catch block, however, closes the connection in every case.
			Dim conState As ConnectionState = dsixfms.Connection.State

			If conState <> ConnectionState.Open Then dsixfms.OpenConnection()

			Dim cmd As System.Data.Common.DbCommand = dsixfms.Connection.CreateCommand

			Dim currUID As Integer = 0
			' Without a signed-in user the change is stamped with user id 0.
			If Not DRARALIOSecurityProvider.CurrentUser Is Nothing Then currUID = DRARALIOSecurityProvider.CurrentUser.ID

			cmd.CommandText = "UPDATE T_FM_BELEGPERS SET APFREI=-1,FUNKTION=NULL,BEMERKUNG=NULL, CHDAT=GetDate(), CHUID=" & currUID & " WHERE ROW_ID=" & RowId
			' A ROW_ID that matches nothing updates zero rows and still returns True; only an
			' exception gives False.
			cmd.ExecuteNonQuery()

			cmd.Dispose()
			If conState = ConnectionState.Closed Then dsixfms.CloseConnection()

			Return True
		Catch ex As Exception
			If Not dsixfms Is Nothing Then dsixfms.CloseConnection()
			Return False
		End Try
	End Function

	''' <summary>
	''' Convenience overload that frees the row identified by Row.RowId.
	''' </summary>
	Public Function APMakeFree(ByVal dsixfms As TORTERIODataSource, ByVal Row As FM_BelegRow) As Boolean
		'Eine Zeile freigeben
		Return APMakeFree(dsixfms, Row.RowId)
	End Function

	''' <summary>
	''' die nächste freie RaumNr wird ermittelt 
	''' </summary>
	''' <remarks>Gibt die nächste freie RaumNr zurück, -1 bei Fehler
	''' </remarks>
	Public Function APGetNextRaumNr(ByVal dsixfms As TORTERIODataSource) As Integer
		Try
			Dim conState As ConnectionState = dsixfms.Connection.State

			If conState <> ConnectionState.Open Then dsixfms.OpenConnection()

			Dim cmd As System.Data.Common.DbCommand = dsixfms.Connection.CreateCommand
			' Looks at both the occupancy and the room table so the new number is higher than any
			' room known to either. Example: maxima 12 and 17 give 18.
			cmd.CommandText = "SELECT Max(RAUMNR)+1 FROM (SELECT RAUMNR FROM T_FM_BELEGPERS UNION ALL SELECT RAUMNR FROM T_FM_BELEGPERS_RAUM) AS r"

			' On empty tables MAX yields NULL, and converting it to Integer throws, so the
			' result is -1.
			Dim result As Integer = CType(cmd.ExecuteScalar, Integer)

			cmd.Dispose()
			If conState = ConnectionState.Closed Then dsixfms.CloseConnection()

			Return result
		Catch ex As Exception
			If Not dsixfms Is Nothing Then dsixfms.CloseConnection()
			Return -1
		End Try
	End Function

	''' <summary>
	''' der Arbeitsplatz wird entfernt 
	''' </summary>
	''' <remarks>Gibt True zurück, wenn der Arbeitsplatz gelöscht wurde
	''' </remarks>
	Public Function APDelete(ByVal dsixfms As TORTERIODataSource, ByVal RowId As Integer) As Boolean
		Try
			Dim conState As ConnectionState = dsixfms.Connection.State

			If conState <> ConnectionState.Open Then dsixfms.OpenConnection()

			Dim cmd As System.Data.Common.DbCommand = dsixfms.Connection.CreateCommand

			' Removes exactly one occupancy row; as with APMakeFree, a missing ROW_ID still
			' returns True.
			cmd.CommandText = "DELETE FROM T_FM_BELEGPERS WHERE ROW_ID=" & RowId
			cmd.ExecuteNonQuery()

			cmd.Dispose()
			If conState = ConnectionState.Closed Then dsixfms.CloseConnection()

			Return True
		Catch ex As Exception
			If Not dsixfms Is Nothing Then dsixfms.CloseConnection()
			Return False
		End Try
	End Function

	''' <summary>
	''' Convenience overload that deletes the row identified by Row.RowId.
	''' </summary>
	Public Function APDelete(ByVal dsixfms As TORTERIODataSource, ByVal Row As FM_BelegRow) As Boolean
		'Eine Zeile löschen
		Return APDelete(dsixfms, Row.RowId)
	End Function

	''' <summary>
	''' der Arbeitsplatz in einem anderen Raum kopieren
	''' </summary>
	''' <remarks>Gibt True zurück, wenn erfolgreich
	''' </remarks>
	Public Function APCopy2Room(ByVal dsixfms As TORTERIODataSource, ByVal SrcRowId As Integer, ByVal DestRaumNr As Integer, ByVal DestDesk As Integer) As Boolean
		' Duplicates the source row into a new row at DestRaumNr/DestDesk, keeping person,
		' department and RKV data and stamping creator and changer with the current user.
		' APDeleteHighLevel calls it with 0,0 to put a copy back into the department.
		Try
			Dim conState As ConnectionState = dsixfms.Connection.State

			If conState <> ConnectionState.Open Then dsixfms.OpenConnection()

			Dim currUID As Integer = 0
			If Not DRARALIOSecurityProvider.CurrentUser Is Nothing Then currUID = DRARALIOSecurityProvider.CurrentUser.ID

			Dim cmd As System.Data.Common.DbCommand = dsixfms.Connection.CreateCommand

			' The @ names here are placeholders that the following Replace calls substitute as
			' literal text, not bound parameters; every @uid occurrence is replaced, so creator
			' and changer both get currUID.
			cmd.CommandText = "INSERT INTO T_FM_BELEGPERS (ABT_ID,VERSION_ID, PNR, DVERNR, IDENT, UABTEILUNG, FUNKTION, BEMERKUNG,RAUMNR,DESK,FNAM,VNAM,IPA_PNR,IPA_DVERNR,IPA_DSTNRK,IPA_DSTNRZK,RKV_ID,RKV_LEN,CRUID,CRDAT,CHUID,CHDAT) SELECT ABT_ID,VERSION_ID, PNR, DVERNR, IDENT, UABTEILUNG, FUNKTION, BEMERKUNG, @DestRaumNr as RAUMNR, @DestDesk AS DESK, FNAM,VNAM,IPA_PNR,IPA_DVERNR,IPA_DSTNRK,IPA_DSTNRZK,RKV_ID,RKV_LEN,@uid,GetDate(),@uid,GetDate() FROM T_FM_BELEGPERS WHERE ROW_ID=" & SrcRowId
			' A SrcRowId with no match inserts nothing and still returns True.
			cmd.CommandText = cmd.CommandText.Replace("@DestRaumNr", DestRaumNr)
			cmd.CommandText = cmd.CommandText.Replace("@DestDesk", DestDesk)
			cmd.CommandText = cmd.CommandText.Replace("@uid", currUID)
			cmd.ExecuteNonQuery()

			cmd.Dispose()
			If conState = ConnectionState.Closed Then dsixfms.CloseConnection()

			Return True
		Catch ex As Exception
			If Not dsixfms Is Nothing Then dsixfms.CloseConnection()
			Return False
		End Try
	End Function

	''' <summary>
	''' der Arbeitsplatz wird in einem anderen Raum verschoben 
	''' </summary>
	''' <remarks>Gibt True zurück, wenn erfolgreich
	'''</remarks>
	Public Function APMove2Room(ByVal dsixfms As TORTERIODataSource, ByVal SrcRowId As Integer, ByVal DestRaumNr As Integer, ByVal DestDesk As Integer) As Boolean
		' Moves the existing row in place by overwriting RAUMNR and DESK, so ROW_ID and all other
		' columns are kept; APDeleteHighLevel uses 0,0 to return a desk-sharing person to the
		' department.
		Try
			Dim conState As ConnectionState = dsixfms.Connection.State

			If conState <> ConnectionState.Open Then dsixfms.OpenConnection()

			Dim cmd As System.Data.IDbCommand = dsixfms.Connection.CreateCommand
			'70871 RAUMNR, DESK von Ziel zuweisen
			cmd.CommandText = "UPDATE T_FM_BELEGPERS SET RaumNr=@DestRaumNr, Desk=@DestDesk WHERE ROW_ID=" & SrcRowId & ";"
			' The placeholders are replaced textually with the integer values before execution.
			cmd.CommandText = cmd.CommandText.Replace("@DestRaumNr", DestRaumNr)
			cmd.CommandText = cmd.CommandText.Replace("@DestDesk", DestDesk)

			cmd.ExecuteNonQuery()
			cmd.Dispose()

			If conState = ConnectionState.Closed Then
				dsixfms.CloseConnection()
			End If

			Return True
		Catch ex As Exception
			If Not dsixfms Is Nothing Then dsixfms.CloseConnection()
			Return False
		End Try
	End Function

	''' <summary>
	''' Der Arbeitsplatz wird verschoben, kopiert, gelöscht
	''' </summary>
	''' <param name="PhysDelete">ganz löschen</param>  
	''' <remarks>Gibt nichts zurück            
	''' </remarks>
	Public Function APDeleteHighLevel(ByVal dsixfms As TORTERIODataSource, ByVal RaumNr As Integer, ByVal Desk As Integer, ByVal RowId As Integer, ByVal VersionId As Integer, ByVal PhysDelete As Boolean) As Boolean
		' Decides how to remove a person from a desk. Room 0 means the row only sits in the
		' department, so it is deleted outright.
		If RaumNr = 0 Then
			'Person in Abteilung; ganz wegmachen
			APDelete(dsixfms, RowId)
			' Every path yields False: the explicit Return False statements, and reaching End
			' Function, which gives the Boolean default. Callers cannot tell success from the
			' result.
			Return False
		End If

		' On a shared desk other rows keep the desk, so this row can go without leaving a hole.
		' PhysDelete removes it, otherwise it moves to room 0/desk 0, the department pool.
		If APCheckRoomIsDeskSharing(dsixfms, RaumNr, Desk, VersionId) = True Then
			'Deskshare
			If PhysDelete = True Then
				APDelete(dsixfms, RowId)
			Else
				APMove2Room(dsixfms, RowId, 0, 0)
			End If
		Else
			'kein Deskshare; Leerzeile entstehen lassen; Person in Abteilung verschieben
			If PhysDelete = False AndAlso Not APCopy2Room(dsixfms, RowId, 0, 0) Then Return False
			APMakeFree(dsixfms, RowId)
		End If
	End Function

	Public Function APDeleteHighLevel(ByVal dsixfms As TORTERIODataSource, ByVal Row As FM_BelegRow) As Boolean
		' Row-based overload; always uses PhysDelete = False, so the person stays in the
		' department.
		Return APDeleteHighLevel(dsixfms, Row.RaumNr, Row.Desk, Row.RowId, Row.VersionId, False)
	End Function

	''' <summary>
	''' Der Arbeitsplatz wird vollständig entfernt, da die Zeile verwendet wird
	''' </summary>
	Public Function APDeleteComplete(ByVal ds As TORTERIODataSource, Row As FM_BelegRow) As Boolean
		' Deletes every row at this room/desk/version, shared occupants included, then deletes the
		' workplace position through PosUid.
		Try
			' Because the filter is RAUMNR, DESK and VERSION_ID rather than ROW_ID, all
			' co-occupants of a shared desk go with it.
			ds.ExcecuteNonQuery("DELETE FROM T_FM_BELEGPERS WHERE RAUMNR=" & Row.RaumNr & " AND DESK=" & Row.Desk & " AND VERSION_ID=" & Row.VersionId)
			TORTERIO.BLL.FMBelegungLayer.DeleteAPPosition(ds, Row.PosUid)
			'Prüfen ob noch eine Person im Raum ist, z.B. Fläche geteilt zw. 2 Abt.
			If CInt(ds.GetValue("SELECT Count(RaumNr) FROM T_FM_BELEGPERS WHERE RAUMNR=" & Row.RaumNr &
						   " AND VERSION_ID=" & Row.VersionId)) = 0 Then
				'Letzte Person im Raum wurde gelöscht
				Return RoomDeleteComplete(ds, Row)
			End If
			' Rows for the room remain (for example an area shared by two departments), so only
			' the desk was removed.
			Return True

		Catch ex As Exception
			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes all occupancy rows of the room in the version, then the room record, then the
	''' position given by Row.PosUid. An exception in a later step leaves the earlier deletes done
	''' and returns False.
	''' </summary>
	Public Function RoomDeleteComplete(ByVal ds As TORTERIODataSource, Row As FM_BelegRow) As Boolean
		Try
			ds.ExcecuteNonQuery("DELETE FROM T_FM_BELEGPERS WHERE RAUMNR=" & Row.RaumNr & " AND VERSION_ID=" & Row.VersionId)
			ds.ExcecuteNonQuery("DELETE FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR=" & Row.RaumNr & " AND VERSION_ID=" & Row.VersionId)
			TORTERIO.BLL.FMBelegungLayer.DeleteAPPosition(ds, Row.PosUid)
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function

	''' <summary>
	''' der Raum wird in T_FM_BELEGPERS_RAUM angelegt
	''' </summary>
	''' <remarks>Gibt die neue RaumNr zurück, -1 bei Fehler
	'''</remarks>
	Public Function APCreateNewRoom(ByVal dsixfms As TORTERIODataSource, ByVal Vers As Integer, Optional ByVal Raumtyp As Integer = 1, Optional roomRkvId As String = "") As Integer
		' Allocates a room number and inserts the room record in T_FM_BELEGPERS_RAUM; the number
		' is returned so callers can add desks, for example with APCreateEmptyDesks.
		Try
			Dim conState As ConnectionState = dsixfms.Connection.State

			If conState <> ConnectionState.Open Then dsixfms.OpenConnection()

			Dim cmd As System.Data.Common.DbCommand = dsixfms.Connection.CreateCommand

			Dim currUID As Integer = 0
			If Not DRARALIOSecurityProvider.CurrentUser Is Nothing Then currUID = DRARALIOSecurityProvider.CurrentUser.ID

			' The new number is the highest RAUMNR in T_FM_BELEGPERS and T_FM_BELEGPERS_RAUM plus 1,
			' or 1 when no rows exist. For example, a maximum of 41 gives 42.
			cmd.CommandText = "SELECT isnull(Max(RAUMNR)+1,1) FROM (SELECT RAUMNR FROM T_FM_BELEGPERS UNION ALL SELECT RAUMNR FROM T_FM_BELEGPERS_RAUM) AS r"
			' Under Option Strict Off the scalar converts implicitly; isnull ensures a value even
			' when both tables are empty.
			Dim rn As Integer = cmd.ExecuteScalar

			cmd.CommandText = "INSERT INTO T_FM_BELEGPERS_RAUM (VERSION_ID,RAUMNR,RAUMTYP,RKV_ID,CRUID,CRDAT,CHUID,CHDAT) " +
							  "VALUES (@dvers,@raumnr,@raumtyp,@rkvid,@cruid,@crdat,@chuid,@chdat)"

			cmd.Parameters.Add(dsixfms.GetNewParameter("dvers", Vers))
			cmd.Parameters.Add(dsixfms.GetNewParameter("raumnr", rn))
			cmd.Parameters.Add(dsixfms.GetNewParameter("raumtyp", Raumtyp))
			' An empty roomRkvId is stored as NULL rather than as an empty string.
			cmd.Parameters.Add(dsixfms.GetNewParameter("rkvid", If(roomRkvId <> String.Empty, (roomRkvId), DBNull.Value)))
			cmd.Parameters.Add(dsixfms.GetNewParameter("cruid", currUID))
			' The timestamps come from the client clock via Now, while other functions here use
			' the server's GetDate().
			cmd.Parameters.Add(dsixfms.GetNewParameter("crdat", Now))
			cmd.Parameters.Add(dsixfms.GetNewParameter("chuid", currUID))
			cmd.Parameters.Add(dsixfms.GetNewParameter("chdat", Now))

			cmd.ExecuteNonQuery()
			cmd.Dispose()

			If conState = ConnectionState.Closed Then dsixfms.CloseConnection()

			' On failure -1 is returned, which is distinguishable from any allocated number
			' because allocation starts at 1.
			Return rn
		Catch ex As Exception
			If Not dsixfms Is Nothing Then dsixfms.CloseConnection()
			Return -1
		End Try
	End Function

	''' <summary>
	''' Die leere Arbeitsplätze werden geschaffen
	''' </summary>
	Public Function APCreateEmptyDesks(ByVal ds As TORTERIODataSource, ByVal RaumNr As Integer, ByVal AbtId As Integer, ByVal RKVId As String, ByVal VersId As Integer, ByVal Anzahl As Integer, ByVal UID As Integer) As Boolean
		' Inserts Anzahl empty workplaces numbered 1 to Anzahl in the room. Example: Anzahl 3
		' creates desks 1, 2 and 3. Anzahl 0 or less inserts nothing and returns True.
		Try
			For i As Integer = 1 To Anzahl

				' params(10) declares 11 slots, indexes 0 to 10, one for each placeholder.
				Dim params(10) As System.Data.Common.DbParameter

				' A new parameter array is built on each pass, so a parameter object is never
				' reused across executions.
				params(0) = ds.GetNewParameter("@versionid", VersId)
				params(1) = ds.GetNewParameter("@abtid", AbtId)
				' Empty desks use fixed placeholder values: PNR "0000000", DVERNR '1' (in the SQL
				' text), IDENT "Neuer Arbeitsplatz" and APFREI True.
				params(2) = ds.GetNewParameter("@pnr", "0000000")
				params(3) = ds.GetNewParameter("@ident", "Neuer Arbeitsplatz")
				params(4) = ds.GetNewParameter("@apfrei", True)
				params(5) = ds.GetNewParameter("@raumnr", RaumNr)
				params(6) = ds.GetNewParameter("@desk", i)
				params(7) = ds.GetNewParameter("@fnam", "Neuer")
				params(8) = ds.GetNewParameter("@vnam", "Arbeitsplatz")
				params(9) = ds.GetNewParameter("@rkv_id", RKVId)
				params(10) = ds.GetNewParameter("@uid", UID)

				Dim strSQL As String = ""
				strSQL = "INSERT INTO T_FM_BELEGPERS (VERSION_ID,ABT_ID,PNR,DVERNR,IDENT,APFREI,RAUMNR,DESK,FNAM,VNAM,"
				strSQL += "RKV_ID,RKV_LEN,CRUID,CRDAT,CHUID,CHDAT) VALUES (@versionid,@abtid,@pnr,'1',@ident,@apfrei,@raumnr,"
				' RKV_LEN is computed in SQL from the same @rkv_id value with Len().
				strSQL += "@desk,@fnam,@vnam,@rkv_id,Len(@rkv_id),@uid,GetDate(),@uid, GetDate() )"

				' If an insert fails, the loop stops and False is returned; rows already inserted
				' by earlier passes are not removed by this method.
				ds.ExcecuteNonQuery(strSQL, params)
			Next
		Catch ex As Exception
			Return False
		End Try

		Return True
	End Function

	Public Sub APInsertNewPerson(ByVal ds As TORTERIODataSource, ByVal abtId As Integer, ByVal versId As Integer, ByVal pnr As String,
								 ByVal dvernr As String, ByVal ident As String, ByVal fnam As String, ByVal vnam As String,
								 ByVal uabt As String, ByVal funkt As String, ByVal bem As String, ByVal raumnr As Integer, ByVal desk As Integer,
								 ByVal dstnrk As String, ByVal dstnrzk As String, ByVal rkvId As String, ByVal uid As Integer)
		' Inserts a fully occupied row through InsertUpateManager. Nothing is caught here, so
		' errors reach the caller.
		Dim iu As TORTERIO.BLL.InsertUpateManager = New TORTERIO.BLL.InsertUpateManager(ds, "T_FM_BELEGPERS")

		iu.AddDataParameter("ABT_ID", abtId)
		iu.AddDataParameter("VERSION_ID", versId)
		iu.AddDataParameter("PNR", pnr)
		iu.AddDataParameter("DVERNR", dvernr)
		iu.AddDataParameter("IDENT", ident)
		iu.AddDataParameter("UABTEILUNG", uabt)
		iu.AddDataParameter("FUNKTION", funkt)
		iu.AddDataParameter("BEMERKUNG", bem)
		iu.AddDataParameter("RAUMNR", raumnr)
		iu.AddDataParameter("DESK", desk)
		iu.AddDataParameter("FNAM", fnam)
		iu.AddDataParameter("VNAM", vnam)

		' The IPA_ columns receive the same PNR and DVERNR as the main columns.
		iu.AddDataParameter("IPA_PNR", pnr)
		iu.AddDataParameter("IPA_DVERNR", dvernr)
		iu.AddDataParameter("IPA_DSTNRK", dstnrk)
		iu.AddDataParameter("IPA_DSTNRZK", dstnrzk)

		iu.AddDataParameter("RKV_ID", rkvId)
		' rkvId must not be Nothing, because its Length is read directly.
		iu.AddDataParameter("RKV_LEN", rkvId.Length)

		iu.AddDataParameter("CRUID", uid)
		iu.AddDataParameter("CRDAT", Date.Now)
		iu.AddDataParameter("CHUID", uid)
		iu.AddDataParameter("CHDAT", Date.Now)

		iu.PerformInsert()
	End Sub


	''' <summary>
	''' Die Zeile mit neue PNR DVNR aktualisieren
	''' </summary>
	Public Sub APUpdateRowWithPNR(ByVal ds As TORTERIODataSource, ByVal newPNR As String, ByVal newDVNR As Integer, abtid As Integer, ByVal rowId As Integer, ByVal uid As Integer)

		' Takes the first person that FMPerson returns for the PNR/DVNR; an empty result throws on
		' Rows(0), and nothing here catches it.
		Dim person As DataRow = FMPerson.GetPersonByPNR(ds, newPNR, newDVNR).Rows(0)

		Dim iu As TORTERIO.BLL.InsertUpateManager = New TORTERIO.BLL.InsertUpateManager(ds, "T_FM_BELEGPERS")

		iu.AddDataParameter("ABT_ID", abtid)
		iu.AddDataParameter("PNR", newPNR)
		iu.AddDataParameter("DVERNR", newDVNR)
		' APFREI 0 marks the desk as occupied, which APGetRowsByPNR and the other-RKV queries
		' filter on.
		iu.AddDataParameter("APFREI", 0)
		iu.AddDataParameter("IDENT", person("IDENT").ToString.Trim)
		iu.AddDataParameter("FNAM", person("FNAM").ToString.Trim)
		iu.AddDataParameter("VNAM", person("VNAM").ToString.Trim)

		iu.AddDataParameter("IPA_PNR", newPNR)
		iu.AddDataParameter("IPA_DVERNR", newDVNR)
		iu.AddDataParameter("IPA_DSTNRK", person("DSTNRK").ToString.Trim)
		iu.AddDataParameter("IPA_DSTNRZK", person("DSTNRZK").ToString.Trim)

		' The creation stamp is overwritten as well as the change stamp, so the row looks newly
		' created by uid.
		iu.AddDataParameter("CRUID", uid)
		iu.AddDataParameter("CRDAT", Date.Now)
		iu.AddDataParameter("CHUID", uid)
		iu.AddDataParameter("CHDAT", Date.Now)

		iu.AddWhereParameter("ROW_ID", rowId)

		iu.PerformUpdate()

	End Sub

	''' <summary>
	''' der Arbeitsplatz wird im bereits existierenden Raum hinzugefügt 
	''' </summary>
	Public Function APAppendEmptyDesks(ByVal ds As TORTERIODataSource, ByVal RaumNr As Integer, ByVal AbtId As Integer, ByVal RKVId As String, ByVal VersId As Integer, ByVal UID As Integer) As Boolean
		' Appends one empty desk after the highest existing desk number. Example: desks 1 to 3
		' give desk 4. The conversion of a NULL maximum depends on GetValue and CInt and is not
		' caught here.
		Dim Desk As Integer = CInt(ds.GetValue("SELECT MAx(Desk) FROM T_FM_BELEGPERS WHERE RAUMNR=" & RaumNr & " AND VERSION_ID=" & VersId))
		Desk = Desk + 1
		Return APAppendEmptyDesks(ds, RaumNr, Desk, AbtId, RKVId, VersId, UID)
	End Function

	''' <summary>
	''' der Arbeitsplatz wird im bereits existierenden Raum hinzugefügt 
	''' </summary>
	Public Function APAppendEmptyDesks(ByVal ds As TORTERIODataSource, ByVal RaumNr As Integer, ByVal desk As Integer, ByVal AbtId As Integer, ByVal RKVId As String, ByVal VersId As Integer, ByVal UID As Integer) As Boolean
		' Inserts a single empty workplace at the given desk number, using the same placeholder
		' values as APCreateEmptyDesks; the desk number is not checked against existing rows.
		Try
			Dim params(10) As System.Data.Common.DbParameter

			params(0) = ds.GetNewParameter("@versionid", VersId)
			params(1) = ds.GetNewParameter("@abtid", AbtId)
			params(2) = ds.GetNewParameter("@pnr", "0000000")
			params(3) = ds.GetNewParameter("@ident", "Neuer Arbeitsplatz")
			params(4) = ds.GetNewParameter("@apfrei", True)
			params(5) = ds.GetNewParameter("@raumnr", RaumNr)
			params(6) = ds.GetNewParameter("@desk", desk)
			params(7) = ds.GetNewParameter("@fnam", "Neuer")
			params(8) = ds.GetNewParameter("@vnam", "Arbeitsplatz")
			params(9) = ds.GetNewParameter("@rkv_id", RKVId)
			params(10) = ds.GetNewParameter("@uid", UID)

			Dim strSQL As String = ""
			strSQL = "INSERT INTO T_FM_BELEGPERS (VERSION_ID,ABT_ID,PNR,DVERNR,IDENT,APFREI,RAUMNR,DESK,FNAM,VNAM,"
			strSQL += "RKV_ID,RKV_LEN,CRUID,CRDAT,CHUID,CHDAT) VALUES (@versionid,@abtid,@pnr,'1',@ident,@apfrei,@raumnr,"
			strSQL += "@desk,@fnam,@vnam,@rkv_id,Len(@rkv_id),@uid,GetDate(),@uid, GetDate() )"

			Dim result As Integer = ds.ExcecuteNonQuery(strSQL, params)
		Catch ex As Exception
			Return False
		End Try

		Return True
	End Function

	''' <summary>
	''' Ermittelt die höchste Desk-Nummer des Raums in der Version
	''' </summary>
	''' <remarks> Gibt die höchste Desk-Nr der RaumNr zurück, -1 bei Fehler
	''' </remarks>
	Public Function APGetRoomUsedDeskCount(ByVal dsixfms As TORTERIODataSource, ByVal RaumNr As Integer, ByVal Version As Integer) As Integer
		Try
			Dim conState As ConnectionState = dsixfms.Connection.State
			If conState <> ConnectionState.Open Then dsixfms.OpenConnection()

			Dim cmd As System.Data.Common.DbCommand = dsixfms.Connection.CreateCommand
			' Returns the highest desk number, not a row count: desks 1 and 4 give 4. For a room
			' with no rows MAX is NULL and the conversion fails, so the result is -1.
			cmd.CommandText = "SELECT DISTINCT MAX(DESK) FROM T_FM_BELEGPERS WHERE RAUMNR=" & RaumNr & " AND VERSION_ID=" & Version
			Dim result As Integer = cmd.ExecuteScalar
			If conState = ConnectionState.Closed Then dsixfms.CloseConnection()
			Return result
		Catch ex As Exception
			If Not dsixfms Is Nothing Then dsixfms.CloseConnection()
			Return -1
		End Try
	End Function

	''' <summary>
	''' Ermittelt die maximale Anzahl der Plätze laut Raumtyp
	''' </summary>
	''' <remarks> Gibt die Kopfzahl des Raumtyps zurück, -1 bei Fehler
	''' </remarks>
	Public Function APGetRoomMaxDeskCount(ByVal dsixfms As TORTERIODataSource, ByVal RaumNr As Integer, ByVal Version As Integer) As Integer
		' Looks up the room's type, then that type's KOPF (head count). A missing room converts to
		' type 0 and a missing type converts to 0, so both give 0 rather than -1.
		Try
			Dim conState As ConnectionState = dsixfms.Connection.State

			If conState <> ConnectionState.Open Then dsixfms.OpenConnection()

			Dim cmd As System.Data.Common.DbCommand = dsixfms.Connection.CreateCommand

			cmd.CommandText = "SELECT RAUMTYP FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR=" & RaumNr & " AND VERSION_ID=" & Version
			Dim Typ As Integer = CType(cmd.ExecuteScalar, Integer)

			cmd.CommandText = "SELECT KOPF FROM T_FM_RAUMTYP WHERE ID=" & Typ

			Dim result As Integer = CType(cmd.ExecuteScalar, Integer)

			If conState = ConnectionState.Closed Then dsixfms.CloseConnection()
			Return result
		Catch ex As Exception
			If Not dsixfms Is Nothing Then dsixfms.CloseConnection()
			Return -1
		End Try
	End Function

	''' <summary>
	''' Prüft ob der Raum voll ist
	''' </summary>
	''' <remarks> Gibt true wenn noch eine person aufgenommen werden kann.
	''' </remarks>
	Public Function APCheckRoomNOTIsFull(ByVal ds As TORTERIODataSource, ByVal RaumNr As Integer, ByVal Version As Integer) As Boolean
		' True while the number of distinct desks in the room is below the type's KOPF. Example:
		' KOPF 4 and rows at desks 1, 2, 2, 3 count 3 desks, so True. A shared desk counts once.
		' Any error gives False, which reads as full.
		Try
			Dim Typ As Integer = CInt(ds.GetValue("SELECT RAUMTYP FROM T_FM_BELEGPERS_RAUM WHERE RAUMNR=" & RaumNr & " AND VERSION_ID=" & Version))
			Dim kopf As Integer = CInt(ds.GetValue("SELECT KOPF FROM T_FM_RAUMTYP WHERE ID=" & Typ))
			Dim sql As String = "select count(raumnr) from" & vbNewLine
			sql &= "(" & vbNewLine
			sql &= "select distinct raumnr,desk,VERSION_ID from t_fm_belegpers" & vbNewLine
			sql &= "where raumnr=@rnr and VERSION_ID=@versid" & vbNewLine
			sql &= ") as xx" & vbNewLine

			Dim params(1) As System.Data.Common.DbParameter

			params(0) = ds.GetNewParameter("@rnr", RaumNr)
			params(1) = ds.GetNewParameter("@versid", Version)
			Return CType(ds.GetValue(sql, params), Integer) < kopf
		Catch ex As Exception
			Return False
		End Try
	End Function

	''' <summary>
	''' Prüft ob der Arbeitsplatz besetzt aufgenommen oder Desk sharing ist. Ein mehr als eine Belegung 
	''' </summary>
	''' <remarks> Gibt true als Deskshare
	''' </remarks>
	Public Function APCheckRoomIsDeskSharing(ByVal ds As TORTERIODataSource, ByVal rowid As Integer) As Boolean
		' Resolves a ROW_ID to its room, desk and version and delegates to the overload below; an
		' unknown ROW_ID gives False.
		Dim sql As String = "SELECT * FROM T_FM_BELEGPERS WHERE ROW_ID=@rowid"
		Dim dr As DataRow
		Dim params(0) As System.Data.Common.DbParameter

		params(0) = ds.GetNewParameter("@rowid", rowid)

		Dim dt As DataTable = ds.RunQuery(sql, params)
		If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
			dr = dt.Rows(0)
			Return APCheckRoomIsDeskSharing(ds, CType(dr("RAUMNR"), Integer), CType(dr("DESK"), Integer), CType(dr("VERSION_ID"), Integer))
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Prüft ob der Arbeitsplatz besetzt aufgenommen oder Desk sharing ist. Ein mehr als eine Belegung 
	''' </summary>
	''' <remarks> Gibt true als Deskshare
	''' </remarks>
	Public Function APCheckRoomIsDeskSharing(ByVal dsixfms As TORTERIODataSource, ByVal RaumNr As Integer, ByVal Desk As Integer, ByVal Version As Integer) As Boolean
		'Prüft ob der Platz als Deskshring belegt ist.
		Try
			' True when more than one row occupies the same room/desk/version. Example: two rows
			' at room 5, desk 2 give a count of 2, so True. Errors give False, which is treated as
			' not shared.
			Dim conState As ConnectionState = dsixfms.Connection.State

			If conState <> ConnectionState.Open Then dsixfms.OpenConnection()

			Dim cmd As System.Data.IDbCommand = dsixfms.Connection.CreateCommand
			cmd.CommandText = "SELECT Count(RaumNr) FROM T_FM_BELEGPERS WHERE RAUMNR=" & RaumNr & " AND DESK=" & Desk & " AND VERSION_ID=" & Version
			Dim Result As Integer = CType(cmd.ExecuteScalar, Integer)
			cmd.Dispose()
			If conState = ConnectionState.Closed Then dsixfms.CloseConnection()
			Return Result > 1
		Catch ex As Exception
			If Not dsixfms Is Nothing Then dsixfms.CloseConnection()
			Return False
		End Try
	End Function

	''' <summary>
	''' geben wir Abteilungen den Namen 
	''' </summary>
	''' <remarks> Gibt die Abteilung Name 
	''' </remarks>
	Public Function APGetAbtName(ByVal ds As TORTERIODataSource, ByVal AbtId As Integer) As String
		' The state is captured outside the Try so the catch block can also close only a
		' connection it opened.
		Dim conState As ConnectionState = ds.Connection.State
		Try
			If conState <> ConnectionState.Open Then ds.OpenConnection()

			Dim cmd As System.Data.Common.DbCommand = ds.Connection.CreateCommand
			cmd.CommandText = "SELECT NAME FROM T_FM_ABTEILUNG WHERE ID=" & AbtId

			' No matching department gives Nothing; errors also return Nothing.
			Dim result As String = cmd.ExecuteScalar

			cmd.Dispose()
			If conState = ConnectionState.Closed Then ds.CloseConnection()

			Return result
		Catch ex As Exception
			If conState = ConnectionState.Closed Then ds.CloseConnection()
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' die AbteilungId bekommen 
	''' </summary>
	Public Function APGetAbtIDByRKVIdAndName(ByVal ds As TORTERIODataSource, ByVal Name As String, ByVal RKVId As String) As Integer
		' No match makes ExecuteScalar return Nothing, which converts to 0, so 0 means not found
		' and -1 means an error.
		Dim conState As ConnectionState = ds.Connection.State
		Try
			If conState <> ConnectionState.Open Then ds.OpenConnection()
			Dim cmd As System.Data.IDbCommand = ds.Connection.CreateCommand
			cmd.CommandText = "SELECT ID FROM T_FM_ABTEILUNG WHERE NAME=@name AND RKV_ID=@rkvid"
			' Nothing arguments are sent as empty strings so the parameters always have a value.
			cmd.Parameters.Add(ds.GetNewParameter("name", If(Name, String.Empty)))
			cmd.Parameters.Add(ds.GetNewParameter("rkvid", If(RKVId, String.Empty)))
			Dim Result As Integer = CType(cmd.ExecuteScalar, Integer)
			cmd.Dispose()
			If conState = ConnectionState.Closed Then ds.CloseConnection()
			Return Result
		Catch ex As Exception
			If conState = ConnectionState.Closed Then ds.CloseConnection()
			Return -1
		End Try
	End Function

	''' <summary>
	''' ändern wir die gesamte Abteilung von Raum
	''' </summary>
	Public Sub APChangeAbt(ByVal ds As TORTERIODataSource, ByVal RoomNr As Integer, ByVal AbtId As Integer, ByVal VersId As Integer)
		' Reassigns every row of the room in the version to AbtId, occupied and empty desks alike;
		' errors are swallowed, so the caller gets no signal.
		Dim conState As ConnectionState = ds.Connection.State
		Try
			If conState <> ConnectionState.Open Then ds.OpenConnection()
			Dim cmd As System.Data.IDbCommand = ds.Connection.CreateCommand
			cmd.CommandText = "UPDATE T_FM_BELEGPERS SET ABT_ID=" & AbtId & " WHERE RAUMNR=" & RoomNr & " AND VERSION_ID=" & VersId
			cmd.ExecuteNonQuery()
			cmd.Dispose()
			If conState = ConnectionState.Closed Then ds.CloseConnection()
		Catch ex As Exception
			If conState = ConnectionState.Closed Then ds.CloseConnection()
		End Try
	End Sub

	''' <summary>
	''' Single-row variant without error handling; exceptions reach the caller.
	''' </summary>
	Public Sub APChangeAbt(ByVal ds As TORTERIODataSource, ByVal rowId As Integer, ByVal abtId As Integer)
		ds.ExcecuteNonQuery("UPDATE T_FM_BELEGPERS SET ABT_ID=" & abtId & " WHERE ROW_ID=" & rowId)
	End Sub

	''' <summary>
	''' Prüft ob die PNR in den angegebenen Versionen verwendet wird
	''' </summary>
	Public Function APIsPNRUsed(ByVal ds As TORTERIODataSource, ByVal PNR As String, ByVal DVERNR As String, ByVal LiegId As String, ByVal VersIdSQLIn As String) As Boolean
		' VersIdSQLIn is a comma-separated list of integer version ids. A part that is not an
		' integer throws inside BuildVersionInList, and that is caught here as False.
		Dim result As Object
		Dim conState As ConnectionState = ds.Connection.State
		Try
			If conState <> ConnectionState.Open Then ds.OpenConnection()
			Dim cmd As System.Data.IDbCommand = ds.Connection.CreateCommand

			Dim versParams As New System.Collections.Generic.List(Of System.Data.Common.DbParameter)
			' Free rows (APFREI set) are not excluded here, unlike APGetRowsByPNR.
			cmd.CommandText = "SELECT PNR FROM T_FM_BELEGPERS WHERE PNR=@pnr AND DVERNR=@dvernr AND VERSION_ID IN (" & BuildVersionInList(ds, VersIdSQLIn, versParams) & ")"

			cmd.Parameters.Add(ds.GetNewParameter("pnr", If(PNR, String.Empty)))
			cmd.Parameters.Add(ds.GetNewParameter("dvernr", If(DVERNR, String.Empty)))
			For Each p As System.Data.Common.DbParameter In versParams
				cmd.Parameters.Add(p)
			Next
			result = cmd.ExecuteScalar

			cmd.Dispose()
			If conState = ConnectionState.Closed Then ds.CloseConnection()

			' No row gives Nothing, which concatenates to an empty string and so gives False; any
			' PNR found gives True.
			Return result & "" <> String.Empty

		Catch ex As Exception
			If conState = ConnectionState.Closed Then ds.CloseConnection()
			Return False
		End Try
	End Function
	''' <summary>
	''' Liefert die Belegungen der PNR unter anderen RKV-IDs als Text
	''' </summary>
	Public Function APIsPNRUsedOtherRkvIds(ByVal ds As TORTERIODataSource, ByVal PNR As String, ByVal DVERNR As String, ByVal rkvId As String) As String
		' Builds one text line for each occupied desk the person holds under another RKV_ID in
		' versions whose Bestand is nonzero, skipping department-only rows with room or desk 0. An
		' empty string means none.
		Try
			Dim sql As String =
			"
						SELECT lieg.Wirtschaftskoerper,obj.bez,db.PNR,db.IDENT,abt.NAME,convert(nvarchar(100),db.RAUMNR) + '-' + convert(nvarchar(100),db.DESK) as RAUMNR_DESK
						,qrr.TUERSNR,qrr.RAUMBUCHNUMMER,qrr.RKV_ID as RAUM_RKV_ID
						FROM T_FM_BELEGPERS as db
						LEFT JOIN T_FM_BELEGPERS_RAUM as dbr on db.raumnr = dbr.raumnr and db.version_id=dbr.version_id
						INNER JOIN T_FM_VERSION as vers on db.version_id=vers.id
						inner join T_FM_ABTEILUNG abt on db.ABT_ID = abt.ID
						left join T_LIEGENSCHAFT lieg on left(db.RKV_ID,6)=lieg.LIEGID
						left join T_OBJEKT obj on left(db.RKV_ID,6)=obj.LIEGID and obj.LIEGID + '-' + obj.OBJID = db.RKV_ID
						left join qrr_raum qrr on dbr.rkv_id=qrr.rkv_id
						WHERE db.PNR=@pnr AND db.DVERNR=@dvernr AND db.RKV_ID <> @rkvid AND db.APFREI=0
						AND vers.Bestand <> 0
						and db.RAUMNR <> 0 and db.DESK <> 0
				"
			' The Liegenschaft is matched on the first 6 characters of RKV_ID, and the object
			' where LIEGID-OBJID equals the full RKV_ID.
			Dim dt As DataTable = ds.RunQuery(sql, {ds.GetNewParameter("pnr", PNR), ds.GetNewParameter("dvernr", DVERNR), ds.GetNewParameter("rkvid", rkvId)})
			Dim result = ""
			For Each dr As DataRow In dt.Rows
				' The room label prefers TUERSNR, then RAUMBUCHNUMMER, then the room's RKV_ID; a
				' NULL value converts through ToString to an empty string and moves the choice to
				' the next column.
				Dim raumNr =
						If(
							dr("TUERSNR").ToString = String.Empty,
							If(
								dr("RAUMBUCHNUMMER").ToString = String.Empty, dr("RAUM_RKV_ID").ToString, dr("RAUMBUCHNUMMER").ToString),
											dr("TUERSNR").ToString)
				result &= String.Format("PNR: {0}, NAME: {1}, Liegenschaft: {2}, Objekt: {3}, RAUMNUMMER: {4}, RAUMNR-DESK: {5}", dr("PNR").ToString, dr("IDENT").ToString, dr("Wirtschaftskoerper").ToString, dr("Bez").ToString, raumNr, dr("RAUMNR_DESK").ToString) & vbNewLine
			Next
			Return result
		Catch ex As Exception
			Return False
		End Try
	End Function

	''' <summary>
	''' Die Zeilen nach PNR und DVNR ermitteln
	''' </summary>
	Public Function APGetRowsByPNR(ByVal ds As TORTERIODataSource, ByVal PNR As String, ByVal DVERNR As String, ByVal Versions As String) As DataTable
		' Returns only occupied rows (APFREI=0) of the PNR/DVERNR in the given versions, or
		' Nothing on any error, including a malformed version list.
		Dim Result As DataTable = Nothing
		Dim ConState As ConnectionState = ds.Connection.State
		Try
			If ConState <> ConnectionState.Open Then ds.OpenConnection()
			Dim queryParams As New System.Collections.Generic.List(Of System.Data.Common.DbParameter)
			queryParams.Add(ds.GetNewParameter("pnr", If(PNR, String.Empty)))
			queryParams.Add(ds.GetNewParameter("dvernr", If(DVERNR, String.Empty)))
			' The version placeholders are appended after pnr and dvernr in the same parameter
			' list, so one array holds every binding.
			Dim versList As String = BuildVersionInList(ds, Versions, queryParams)
			Result = ds.RunQuery("SELECT * FROM T_FM_BELEGPERS WHERE APFREI=0 AND PNR=@pnr AND DVERNR=@dvernr AND VERSION_ID IN (" & versList & ")",
								 queryParams.ToArray())
			If ConState = ConnectionState.Closed Then ds.CloseConnection()
		Catch ex As Exception
			If ConState = ConnectionState.Closed Then ds.CloseConnection()
			Result = Nothing
		End Try
		Return Result
	End Function

	Private Function BuildVersionInList(ByVal ds As TORTERIODataSource, ByVal versions As String, ByVal params As System.Collections.Generic.List(Of System.Data.Common.DbParameter)) As String
		Dim names As New System.Collections.Generic.List(Of String)
		For Each part As String In versions.Split(","c)
			Dim id As Integer = Integer.Parse(part.Trim())
			Dim name As String = "vers" & names.Count
			params.Add(ds.GetNewParameter(name, id))
			names.Add("@" & name)
		Next
		Return String.Join(",", names)
	End Function

	''' <summary>
	''' Same filters as APIsPNRUsedOtherRkvIds but returns the raw joined rows (occupancy and
	''' version columns); errors give Nothing.
	''' </summary>
	Public Function APGetRowsByPNR_ExcludeRkvId(ByVal ds As TORTERIODataSource, ByVal PNR As String, ByVal DVERNR As String, ByVal rkvId As String) As DataTable
		Dim Result As DataTable = Nothing
		Dim ConState As ConnectionState = ds.Connection.State
		Try
			If ConState <> ConnectionState.Open Then ds.OpenConnection()
			Dim sql As String = "SELECT * FROM T_FM_BELEGPERS as db" & vbNewLine
			sql &= "INNER JOIN T_FM_VERSION as vers on db.version_id=vers.id"
			sql &= " WHERE db.PNR=@pnr AND db.DVERNR=@dvernr AND db.RKV_ID <> @rkvid AND db.APFREI=0" & vbNewLine
			sql &= "and vers.Bestand <> 0"
			Result = ds.RunQuery(sql, {ds.GetNewParameter("pnr", If(PNR, String.Empty)), ds.GetNewParameter("dvernr", If(DVERNR, String.Empty)), ds.GetNewParameter("rkvid", If(rkvId, String.Empty))})
			If ConState = ConnectionState.Closed Then ds.CloseConnection()
		Catch ex As Exception
			If ConState = ConnectionState.Closed Then ds.CloseConnection()
			Result = Nothing
		End Try
		Return Result
	End Function

#End Region

#Region "Belaeg_FM"

	''' <summary>
	''' verantwortlich zu Prüfen wird die Fläche ist mit einem Raum zugewiesen. Für jedens green Raum  
	''' </summary>
	''' <remarks>Gibt true wenn der Raum Fläche hat              
	''' </remarks>
	Public Function GBCheckZuw(ByVal dsixfms As TORTERIODataSource, ByVal RKVId As String, ByVal GVersion As Integer) As Boolean
		' True when a T_FM_BELEGFLAECHE row with BER_ID 1 exists for the RKV_ID and version; a
		' missing row gives Nothing from ExecuteScalar and so False.
		Try
			Dim conState As ConnectionState = dsixfms.Connection.State

			If conState <> ConnectionState.Open Then dsixfms.OpenConnection()

			Dim cmd As System.Data.IDbCommand = dsixfms.Connection.CreateCommand

			cmd.CommandText = "SELECT BELEG_ID FROM T_FM_BELEGFLAECHE WHERE BER_ID=1 AND VERS_ID=" & GVersion & " AND RKV_ID=@rkvid"
			cmd.Parameters.Add(dsixfms.GetNewParameter("rkvid", If(RKVId, String.Empty)))
			Dim result As Object = cmd.ExecuteScalar

			cmd.Dispose()
			If conState = ConnectionState.Closed Then dsixfms.CloseConnection()

			Return Not result Is Nothing
		Catch ex As Exception
			If Not dsixfms Is Nothing Then dsixfms.CloseConnection()
			Return False
		End Try
	End Function

	''' <summary>
	''' verantwortlich zu löschen die Flächenzuwehrung. Für jedens green Raum
	''' </summary>
	''' <remarks>Gibt true wenn die Zuweisung gelöscht wird.              
	''' </remarks>
	Public Function GBDeleteZuw(ByVal dsixfms As TORTERIODataSource, ByVal RKVId As String, ByVal GVersion As Integer) As Boolean
		' Deletes every assignment of the RKV_ID in the version regardless of BER_ID, a wider
		' filter than GBCheckZuw; True only if at least one row was removed.
		Try
			Dim conState As ConnectionState = dsixfms.Connection.State

			If conState <> ConnectionState.Open Then dsixfms.OpenConnection()

			Dim cmd As System.Data.IDbCommand = dsixfms.Connection.CreateCommand

			cmd.CommandText = "DELETE FROM T_FM_BELEGFLAECHE WHERE VERS_ID=" & GVersion & " AND RKV_ID=@rkvid"
			cmd.Parameters.Add(dsixfms.GetNewParameter("rkvid", If(RKVId, String.Empty)))
			Dim result As Integer = cmd.ExecuteNonQuery

			cmd.Dispose()
			If conState = ConnectionState.Closed Then dsixfms.CloseConnection()

			Return result > 0
		Catch ex As Exception
			If Not dsixfms Is Nothing Then dsixfms.CloseConnection()
			Return False
		End Try
	End Function

	''' <summary>
	''' geben wir Raum den Quadrat Meter zurück
	''' </summary>
	''' <remarks>Gibt Fläche in Qm
	''' </remarks>
	Public Function GetRoomTypFLIst(ByVal ds As TORTERIODataSource, ByVal TypID As Integer) As Double
		' Returns the area (M2) of the room type; an unknown type converts Nothing to 0, and
		' errors also give 0.
		Try
			Dim conState As ConnectionState = ds.Connection.State

			If conState <> ConnectionState.Open Then ds.OpenConnection()

			Dim cmd As System.Data.Common.DbCommand = ds.Connection.CreateCommand

			cmd.CommandText = "SELECT M2 FROM T_FM_RAUMTYP WHERE ID=" & TypID

			Dim result As Object = cmd.ExecuteScalar

			cmd.Dispose()
			If conState = ConnectionState.Closed Then ds.CloseConnection()

			Return CType(result, Double)
		Catch ex As Exception
			If Not ds Is Nothing Then ds.CloseConnection()
			Return 0
		End Try
	End Function

#End Region

End Module
End Namespace
