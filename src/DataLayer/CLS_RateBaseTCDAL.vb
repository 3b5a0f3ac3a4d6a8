' Loads and saves base rate records in the "RateBase" book: rate id, age qualifying code, number
' of guests and the amount before tax. GetEntityObject fetches one record by document number, and
' GetRateBases fetches all records of a rate. Both resolve the header table from the book name
' before querying and map each row onto CLS_RateBaseTCINFO with null-safe defaults. Insert and
' Update build a header field list, with num_doc included only for Update, and hand it to the book
' helpers. All errors are written to the console and rethrown with a class-and-method prefix.
Imports LORVAVEX.MINETRA.Satelites.eRevMaxCore.EntityObjects

Namespace DataLayer
Public Class CLS_RateBaseTCDAL

	''' <summary>
	''' Only this constant feeds the helper calls below; the three table-name constants are not read
	''' in this class.
	''' </summary>
	Public Const BookName = "RateBase"
	Public Const SubSetName = "SubSet-RateBase"
	Public Const HeaderTableName = "RateBaseENC"
	Public Const DetailTableName = "RateBaseDET"

	Public Function GetEntityObject(Id As Integer) As EntityObjects.CLS_RateBaseTCINFO
		Try
			' The table name comes from the book mapping in the system database, not from
			' HeaderTableName.
			Dim TableName = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.systemconnectionstring)
			' The numeric Id becomes part of the query string, e.g. Id 7 gives "where NUM_DOC =
			' 7".
			Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC = {1}", TableName, Id), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

			' Returned unfilled when no row matches, so callers cannot tell a missing record from
			' an empty one by a Nothing check.
			Dim _Reg As New EntityObjects.CLS_RateBaseTCINFO
			If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
				' Reads row 0 only; a DBNull in any text column becomes "", and a DBNull in RateId
				' becomes 0.
				_Reg.Id = IIf(IsDBNull(dt.Rows(0)("num_doc")), "", dt.Rows(0)("num_doc"))
				_Reg.RateId = IIf(IsDBNull(dt.Rows(0)("RateId")), 0, dt.Rows(0)("RateId"))
				_Reg.AgeQualifyingCode = IIf(IsDBNull(dt.Rows(0)("AgeQualifyingCode")), "", dt.Rows(0)("AgeQualifyingCode"))
				_Reg.NumberOfGuests = IIf(IsDBNull(dt.Rows(0)("NumberOfGuests")), "", dt.Rows(0)("NumberOfGuests"))
				_Reg.AmountBeforeTax = IIf(IsDBNull(dt.Rows(0)("AmountBeforeTax")), "", dt.Rows(0)("AmountBeforeTax"))
			End If

			Return _Reg

		Catch ex As Exception
			Dim msg = String.Format("CLS_RateBaseTCDAL.GetEntityObject: {0}", ex.Message)
			Console.WriteLine(msg)
			' Wraps the failure in a new plain Exception whose message names this method; the
			' original exception type and stack are not kept.
			Throw New Exception(msg)
		End Try
	End Function

	Public Function GetRateBases(RateId As Integer) As List(Of CLS_RateBaseTCINFO)

		Try
			Dim TableName = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.systemconnectionstring)
			' The NUM_DOC > 0 condition leaves out rows whose document number is zero or negative.
			Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 AND RateId = {1}", TableName, RateId), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

			Dim _Reg As New List(Of EntityObjects.CLS_RateBaseTCINFO)

			' Each matching row becomes its own object, in the order the table returns them.
			If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
				For Each dr As DataRow In dt.Rows
					Dim _RateBase As New EntityObjects.CLS_RateBaseTCINFO
					_RateBase.Id = IIf(IsDBNull(dr("num_doc")), "", dr("num_doc"))
					_RateBase.RateId = IIf(IsDBNull(dr("RateId")), 0, dr("RateId"))
					_RateBase.AgeQualifyingCode = IIf(IsDBNull(dr("AgeQualifyingCode")), "", dr("AgeQualifyingCode"))
					_RateBase.NumberOfGuests = IIf(IsDBNull(dr("NumberOfGuests")), "", dr("NumberOfGuests"))
					_RateBase.AmountBeforeTax = IIf(IsDBNull(dr("AmountBeforeTax")), "", dr("AmountBeforeTax"))
					_Reg.Add(_RateBase)
				Next
			End If

			' Empty when nothing matched; the list itself is never Nothing on success.
			Return _Reg

		Catch ex As Exception
			Dim msg = String.Format("CLS_RateBaseTCDAL.GetRateBases: {0}", ex.Message)
			Console.WriteLine(msg)
			Throw New Exception(msg)
		End Try
	End Function

	Public Function Insert(EntityObject As EntityObjects.CLS_RateBaseTCINFO) As Integer
		Try
			'Se valida que el parámetro requerido sea válido.
			If EntityObject IsNot Nothing Then

				Dim _HeadFields As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
				With EntityObject
					' The numeric guest count and amount are sent with the string field type,
					' alongside the integer RateId.
					_HeadFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("RateId", .RateId, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftInteger))
					_HeadFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("AgeQualifyingCode", .AgeQualifyingCode, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
					_HeadFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("NumberOfGuests", .NumberOfGuests, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
					_HeadFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("AmountBeforeTax", .AmountBeforeTax, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
				End With

				' Writes header values only (detail is Nothing) and returns the helper's Integer
				' result unchanged.
				Return CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, _HeadFields, Nothing, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

			Else
				' Caught by the surrounding handler, so the caller sees it prefixed as
				' "CLS_RateBaseTCDAL.Insert: ...".
				Throw New Exception("No recibí el parámetro de .")
			End If
		Catch ex As Exception
			Dim msg = String.Format("CLS_RateBaseTCDAL.Insert: {0}", ex.Message)
			Console.WriteLine(msg)
			Throw New Exception(msg)
		End Try
	End Function

	Public Function Update(EntityObject As EntityObjects.CLS_RateBaseTCINFO) As Integer
		Try
			'Se valida que el parámetro requerido sea válido.
			If EntityObject IsNot Nothing Then
				' The outer and inner With blocks refer to the same object, so .Id below is the
				' entity's Id.
				With EntityObject
					Dim _HeadFields As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
					With EntityObject
						_HeadFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num_doc", .Id, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftInteger))
						_HeadFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("RateId", .RateId, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftInteger))
						_HeadFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("AgeQualifyingCode", .AgeQualifyingCode, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
						_HeadFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("NumberOfGuests", .NumberOfGuests, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
						_HeadFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("AmountBeforeTax", .AmountBeforeTax, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
					End With


					' The record is located by .Id, which is also sent as the num_doc field value.
					Return CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, _HeadFields, Nothing, .Id, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
				End With

			Else
				Throw New Exception("No recibí el parámetro de .")
			End If
		Catch ex As Exception
			Dim msg = String.Format("CLS_RateBaseTCDAL.Update: {0}", ex.Message)
			Console.WriteLine(msg)
			' Update failures, including a Nothing argument, surface here with the Update prefix.
			Throw New Exception(msg)
		End Try
	End Function

End Class
End Namespace
