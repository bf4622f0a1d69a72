' Exposes business-rule evaluation as two GetBusinessRules overloads that pass the request pieces
' (host, rest of URL, cookies, form, query, server and parameter values) unchanged to the content
' API and return its string result. Each overload follows the same order: it stores
' Me.ContentApiInstance in the shared contentAPI field, calls the rule method on it, and in a
' Finally block calls restoreActualUserID for InstanceType.Content, so that call runs whether the
' rule call returns or throws.
Namespace API
        Public Class BusinessRule
            Inherits Common

#Region "Singular member methods."

            ''' <summary>
            ''' 'Does not use V2 Trace messages
            ''' </summary>
            ''' <param name="httpHost"></param>
            ''' <param name="urlRest"></param>
            ''' <param name="cookies"></param>
            ''' <param name="formValues"></param>
            ''' <param name="queryValues"></param>
            ''' <param name="serverValues"></param>
            ''' <param name="paramValues"></param>
            ''' <param name="iRuleID"></param>
            Public Overloads Function GetBusinessRules(ByVal httpHost As String, ByVal urlRest As String, ByVal cookies As String, ByVal formValues As String, ByVal queryValues As String, ByVal serverValues As String, ByVal paramValues As String, ByVal iRuleID As Long) As String
                Try
                    ' contentAPI is set from ContentApiInstance on every call, so each overload
                    ' uses whatever that property yields at call time.
                    contentAPI = Me.ContentApiInstance
                    Return contentAPI.ecmBusinessRulesByID(httpHost, urlRest, cookies, formValues, queryValues, serverValues, paramValues, iRuleID)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.Content)
                End Try
            End Function
            ''' <summary>
            ''' Overload resolution picks this version when the rule is given as a String. It calls
            ''' ecmBusinessRulesByIdentifier instead of ecmBusinessRulesByID, with the other seven
            ''' arguments in the same order.
            ''' </summary>
            Public Overloads Function GetBusinessRules(ByVal httpHost As String, ByVal urlRest As String, ByVal cookies As String, ByVal formValues As String, ByVal queryValues As String, ByVal serverValues As String, ByVal paramValues As String, ByVal sRuleID As String) As String
                Try
                    contentAPI = Me.ContentApiInstance
                    Return contentAPI.ecmBusinessRulesByIdentifier(httpHost, urlRest, cookies, formValues, queryValues, serverValues, paramValues, sRuleID)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.Content)
                End Try
            End Function

#End Region

        End Class
End Namespace
