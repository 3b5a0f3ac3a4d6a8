' Reads and writes rate add-on records (rate id, amount and age qualifying code) kept in the
' "RateAdic" book. Both readers resolve the header table from the book name and run a plain
' SELECT. They copy each row into a CLS_RateAdicTCINFO, turning database nulls into empty strings
' or zero. Insert and Update send a list of header field values to the book helpers with no detail
' rows. Every method logs failures to the console and rethrows them under a message prefixed with
' the class and method name.
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects

Namespace DataLayer
Public Class CLS_RateAdicTCDAL

	''' <summary>
	''' Key handed to every book helper call in this class; the queries find their table through it
	''' at run time rather than through HeaderTableName.
	''' </summary>
	Public Const BookName = "RateAdic"
	Public Const SubSetName = "SubSet-RateAdic"
	Public Const HeaderTableName = "RateAdicENC"
	Public Const DetailTableName = "RateAdicDET"

	Public Function GetEntityObject(Id As Integer) As EntityObjects.CLS_RateAdicTCINFO
		Try
			' Resolved on each call against the system connection, so the query targets whatever
			' header table the book is mapped to.
			Dim TableName = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.systemconnectionstring)
			' Id is formatted straight into the SQL text, so Id 15 gives "Select * from <table>
			' where NUM_DOC = 15".
			Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC = {1}", TableName, Id), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

			' Created before the lookup, so a missing record yields a blank object instead of
			' Nothing.
			Dim _Reg As New EntityObjects.CLS_RateAdicTCINFO
			If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
				' Only the first returned row is read; IIf evaluates both arms, and a DBNull
				' becomes "" here and 0 for RateId.
				_Reg.Id = IIf(IsDBNull(dt.Rows(0)("num_doc")), "", dt.Rows(0)("num_doc"))
				_Reg.RateId = IIf(IsDBNull(dt.Rows(0)("RateId")), 0, dt.Rows(0)("RateId"))
				_Reg.Amount = IIf(IsDBNull(dt.Rows(0)("Amount")), "", dt.Rows(0)("Amount"))
				_Reg.AgeQualifyingCode = IIf(IsDBNull(dt.Rows(0)("AgeQualifyingCode")), "", dt.Rows(0)("AgeQualifyingCode"))
			End If

			Return _Reg

		Catch ex As Exception
			Dim msg = String.Format("CLS_RateAdicTCDAL.GetEntityObject: {0}", ex.Message)
			Console.WriteLine(msg)
			' Callers get a plain Exception carrying only the prefixed message; the caught
			' exception is not attached as an inner one.
			Throw New Exception(msg)
		End Try
	End Function

	Public Function GetRateAdicionales(RateId As Integer) As List(Of CLS_RateAdicTCINFO)

		Try
			Dim TableName = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.systemconnectionstring)
			' NUM_DOC > 0 drops rows numbered zero or below, even when their RateId matches.
			Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 AND RateId = {1}", TableName, RateId), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

			' Starts empty, so a rate with no add-ons returns an empty list, not Nothing.
			Dim _Reg As New List(Of EntityObjects.CLS_RateAdicTCINFO)

			If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
				For Each dr As DataRow In dt.Rows
					Dim _RateAdic As New EntityObjects.CLS_RateAdicTCINFO
					_RateAdic.Id = IIf(IsDBNull(dr("num_doc")), "", dr("num_doc"))
					_RateAdic.RateId = IIf(IsDBNull(dr("RateId")), 0, dr("RateId"))
					_RateAdic.Amount = IIf(IsDBNull(dr("Amount")), "", dr("Amount"))
					_RateAdic.AgeQualifyingCode = IIf(IsDBNull(dr("AgeQualifyingCode")), "", dr("AgeQualifyingCode"))
					_Reg.Add(_RateAdic)
				Next
			End If

			Return _Reg

		Catch ex As Exception
			Dim msg = String.Format("CLS_RateAdicTCDAL.GetRateAdicionales: {0}", ex.Message)
			Console.WriteLine(msg)
			Throw New Exception(msg)
		End Try
	End Function

	Public Function Insert(EntityObject As EntityObjects.CLS_RateAdicTCINFO) As Integer
		Try
			'Se valida que el parámetro requerido sea válido.
			If EntityObject IsNot Nothing Then

				' num_doc is not sent; the Integer coming back from InsertinBook is what this
				' method returns.
				Dim _HeadFields As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
				With EntityObject
					_HeadFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("RateId", .RateId, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftInteger))
					_HeadFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Amount", .Amount, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
					_HeadFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("AgeQualifyingCode", .AgeQualifyingCode, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
				End With

				' Nothing in the detail slot means only header fields are written.
				Return CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, _HeadFields, Nothing, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

			Else
				' Raised inside the Try, so it reaches the caller as "CLS_RateAdicTCDAL.Insert: No
				' recibí el parámetro de .".
				Throw New Exception("No recibí el parámetro de .")
			End If
		Catch ex As Exception
			Dim msg = String.Format("CLS_RateAdicTCDAL.Insert: {0}", ex.Message)
			Console.WriteLine(msg)
			Throw New Exception(msg)
		End Try
	End Function

	Public Function Update(EntityObject As EntityObjects.CLS_RateAdicTCINFO) As Integer
		Try
			'Se valida que el parámetro requerido sea válido.
			If EntityObject IsNot Nothing Then
				With EntityObject
					Dim _HeadFields As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
					With EntityObject
						' num_doc goes in both the field list and, through .Id, the key argument
						' of UpdateinBook.
						_HeadFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num_doc", .Id, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftInteger))
						_HeadFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("RateId", .RateId, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftInteger))
						_HeadFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Amount", .Amount, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
						_HeadFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("AgeQualifyingCode", .AgeQualifyingCode, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
					End With


					Return CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, _HeadFields, Nothing, .Id, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
				End With

			Else
				Throw New Exception("No recibí el parámetro de .")
			End If
		Catch ex As Exception
			Dim msg = String.Format("CLS_RateAdicTCDAL.Update: {0}", ex.Message)
			Console.WriteLine(msg)
			Throw New Exception(msg)
		End Try
	End Function

End Class
End Namespace
