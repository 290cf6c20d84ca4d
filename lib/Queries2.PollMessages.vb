' Saves a popup message for a scheme, a group or a single account by writing a poll-message row
' and then the message content through SaveMessage. An existing row for the same target is reused,
' so each target keeps one message record that is overwritten.
Imports HelpersAutoprov
Imports HelpersObnorelPublic

Partial Public Class Queries2

    Partial Public Class PollMessages

        Public Shared Function SendMessage(schemeGUID As String, groupGUID As String, accountGUID As String, messageLevel As AutoprovConsts.Intern.MessageLevel, MessageDateLimit As Date, Message As String, Width As Integer, Height As Integer, Modal As Integer, FadeInMS As Integer, FormBorder As Integer, Position As AutoprovConsts.Intern.MessagePosition, TopMost As Integer) As Boolean
            Dim didSomething As Boolean = False

            Dim dbTable = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.pollMessages)

            Dim queryWhere As String = ""
            ' A scheme-level message matches only rows with an empty group and account, and a
            ' group-level message matches only rows with an empty account. This keeps the three
            ' levels apart.
            Select Case messageLevel
                Case AutoprovConsts.Intern.MessageLevel.ForScheme
                    queryWhere = String.Format(" SchemeGUID='{0}' AND GroupGUID='' AND AccountGUID=''", If(schemeGUID, "").Replace("'", "''"))
                Case AutoprovConsts.Intern.MessageLevel.ForGroup
                    queryWhere = String.Format(" GroupGUID='{0}' AND AccountGUID=''", If(groupGUID, "").Replace("'", "''"))
                Case AutoprovConsts.Intern.MessageLevel.ForAccount
                    queryWhere = String.Format(" AccountGUID='{0}'", If(accountGUID, "").Replace("'", "''"))
            End Select

            Dim messageGUID As String = HelpersObnorelPublic.Common.NewGUID(32)
            Dim messageEditorGUID As String = HelpersObnorelPublic.Common.NewGUID(32)

            ' When a row exists, its GUID and MessageEditorGUID replace the new ones, so both
            ' saves overwrite the existing records.
            Dim dr = HelpersObnorelPublic.SQL2.SELECT_ROW_FROM_TABLE(dbTable, queryWhere, True)
            If Not dr Is Nothing Then
                messageGUID = dr("GUID")
                messageEditorGUID = dr("MessageEditorGUID")
            End If

            Dim arrFieldValues As New ArrayList
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("MessageEditorGUID", messageEditorGUID))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("SchemeGUID", schemeGUID))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("GroupGUID", groupGUID))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("AccountGUID", accountGUID))
            ' A new random six-character ID is written on every call, so a resent message always
            ' gets a different PollMessageID.
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("PollMessageID", HelpersObnorelPublic.Common.GetRandomString(6, HelpersObnorelPublic.Enums.RamdomType.AnyChar)))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("MessageLevel", CInt(messageLevel)))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("MessageDateLimit", MessageDateLimit))
            arrFieldValues.Add(New HelpersObnorelPublic.SQL2.FieldValue("CreatedDate", Now))

            HelpersObnorelPublic.SQL2.SaveRow(dbTable, arrFieldValues, "GUID", messageGUID, False)

            ' The result depends only on SaveMessage; the result of the SaveRow above is not
            ' checked.
            If SaveMessage(messageEditorGUID, Message, Width, Height, Modal, FadeInMS, FormBorder, Position, TopMost) Then
                didSomething = True
            End If

            Return didSomething
        End Function

    End Class

End Class
