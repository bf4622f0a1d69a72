' Manages discussion-board moderation data: IP restrictions, word and emoticon replacement, user
' ranks, and bookkeeping when a thread moves between forums or its summary changes. Each public
' method creates a new EkContentRW from the shared m_RequestInfo, makes the matching data call,
' and passes any exception to EkException.ThrowException. Restrictions, replace words and ranks
' are tied to boards or users through "applies to" links keyed by object type, so the save methods
' store the record first and then write its links. IsIPBanned reads a board's restrictions and
' compares an IPv4 address as a number against each wildcard mask using Str2IP, and
' AddEditRestrictedIP uses it to skip boards that already cover an address. ReplaceWords runs a
' board's word list and then the emoticon list over text through pReplaceWords, and emoticon
' replacements become img tags.
Imports System.Net
Imports System.Text.RegularExpressions

Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.DataIO

Partial Public Class EkContent

#Region "Discussion Board Methods"
#Region "Restricted IP"
    ''' <summary>
    ''' Saves an IP restriction and links it to the boards in AppliesTo. The flow depends on whether
    ''' a record for the same mask already exists. If one exists, links are added to that record and
    ''' no new record is written. If none exists, a new record is stored and every listed board is
    ''' linked. A null or empty AppliesTo is rejected in both cases.
    ''' </summary>
    Public Function AddEditRestrictedIP(ByVal riRestrict As RestrictedIP) As RestrictedIP
        Dim lRestrictID As Long = 0
        Dim aRestrict As RestrictedIP() = Array.CreateInstance(GetType(RestrictedIP), 0)
        Dim bBoardAccess As Boolean = False
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            ' A result greater than zero is the id of the stored record with this mask. All link
            ' calls in this branch use that id, not riRestrict.RestrictedID.
            lRestrictID = dataIO.IsIpRestricted(riRestrict.IPMask)
            If lRestrictID > 0 Then
                If Not (riRestrict.AppliesTo Is Nothing) Then
                    If riRestrict.AppliesTo.Length > 0 Then
                        ' A RestrictedID of 0 means the caller is adding the mask as new even
                        ' though it is already stored. The request is refused only when every
                        ' listed board already bans the address.
                        If riRestrict.RestrictedID = 0 Then
                            For fIndex As Integer = 0 To riRestrict.AppliesTo.Length - 1
                                If (Not IsIPBanned(riRestrict.AppliesTo(fIndex).Id, riRestrict.IPMask.Replace("*", "0"))) Then
                                    bBoardAccess = True
                                End If
                            Next
                            ' bBoardAccess is set if at least one board does not yet ban the
                            ' address. Only those boards get new links in the loop below.
                            If Not bBoardAccess Then
                                Throw (New Exception("IP already restricted."))
                            Else
                                For fIndex As Integer = 0 To riRestrict.AppliesTo.Length - 1
                                    If (Not IsIPBanned(riRestrict.AppliesTo(fIndex).Id, riRestrict.IPMask.Replace("*", "0"))) Then
                                        dataIO.AddAppliesTo(riRestrict.AppliesTo(fIndex).Id, EkEnumeration.CMSObjectTypes.DiscussionBoard, lRestrictID, EkEnumeration.CMSObjectTypes.RestrictedIP)
                                    End If
                                Next
                            End If
                        Else
                            'Get list of current board restrictions
                            Dim listOfBoards As RestrictedIP() = dataIO.SelectRestrictedIP(lRestrictID)
                            ' All links of the records returned for lRestrictID are removed before
                            ' the new list is written, so AppliesTo replaces the previous board
                            ' set. Boards that some other restriction still bans are then skipped
                            ' by IsIPBanned.
                            For Each loi As RestrictedIP In listOfBoards
                                'remove all appliesto
                                dataIO.DeleteAppliesToByObject(loi.RestrictedID, EkEnumeration.CMSObjectTypes.RestrictedIP)
                            Next

                            For fIndex As Integer = 0 To riRestrict.AppliesTo.Length - 1
                                If (Not IsIPBanned(riRestrict.AppliesTo(fIndex).Id, riRestrict.IPMask.Replace("*", "0"))) Then
                                    dataIO.AddAppliesTo(riRestrict.AppliesTo(fIndex).Id, EkEnumeration.CMSObjectTypes.DiscussionBoard, lRestrictID, EkEnumeration.CMSObjectTypes.RestrictedIP)
                                End If
                            Next
                        End If

                    Else
                        Throw (New Exception("A restricted IP needs to apply to at least one board."))
                    End If
                Else
                    Throw (New Exception("A restricted IP needs to apply to at least one board."))
                End If
            Else
                If Not (riRestrict.AppliesTo Is Nothing) Then
                    If riRestrict.AppliesTo.Length > 0 Then
                        ' The new record is stored first so that the RestrictedID it returns can
                        ' be used as the object id of each board link.
                        riRestrict = dataIO.AddEditRestrictedIP(riRestrict)
                        For fIndex As Integer = 0 To riRestrict.AppliesTo.Length - 1
                            dataIO.AddAppliesTo(riRestrict.AppliesTo(fIndex).Id, EkEnumeration.CMSObjectTypes.DiscussionBoard, riRestrict.RestrictedID, EkEnumeration.CMSObjectTypes.RestrictedIP)
                        Next
                    Else
                        Throw (New Exception("A restricted IP needs to apply to at least one board."))
                    End If
                Else
                    Throw (New Exception("A restricted IP needs to apply to at least one board."))
                End If
            End If
            ' In the branch for an existing mask, the object returned is the argument as passed;
            ' its RestrictedID is not replaced by lRestrictID.
            Return (riRestrict)
        Catch ex As Exception
            ' The validation exceptions thrown above also arrive here. The Return after the call
            ' is reached only if ThrowException returns.
            EkException.ThrowException(ex)
            Return (riRestrict)
        End Try
    End Function
    ''' <summary>
    ''' Stores the restriction and adds one board link. Links already present are kept, and the
    ''' IsIPBanned check used by AddEditRestrictedIP is not made here.
    ''' </summary>
    Public Function UpdateRestrictedIP(ByVal riRestrict As RestrictedIP, ByVal AppliesTo As Long) As RestrictedIP
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            riRestrict = dataIO.AddEditRestrictedIP(riRestrict)
            dataIO.AddAppliesTo(AppliesTo, EkEnumeration.CMSObjectTypes.DiscussionBoard, riRestrict.RestrictedID, EkEnumeration.CMSObjectTypes.RestrictedIP)
            Return (riRestrict)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return (riRestrict)
        End Try
    End Function

    Public Sub DeleteRestrictedIP(ByVal id As Long)
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            dataIO.DeleteRestrictedIP(id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The result starts as an empty array, so if the read fails and ThrowException returns, the
    ''' caller gets an empty array rather than Nothing.
    ''' </summary>
    Public Function SelectRestrictedIP(ByVal id As Long) As RestrictedIP()
        Dim ipReturn As RestrictedIP() = Array.CreateInstance(GetType(RestrictedIP), 0)
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            ipReturn = dataIO.SelectRestrictedIP(id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (ipReturn)
    End Function
    ''' <summary>
    ''' IsIPBanned uses this to get every mask that applies to one board.
    ''' </summary>
    Public Function SelectRestrictedIPByBoard(ByVal Boardid As Long) As RestrictedIP()
        Dim ipReturn As RestrictedIP() = Array.CreateInstance(GetType(RestrictedIP), 0)
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            ipReturn = dataIO.SelectRestrictedIPByBoard(Boardid)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (ipReturn)
    End Function

    ''' <summary>
    ''' Returns an IPv4 address. It is taken first from a DNS lookup of the current request's host
    ''' address, and if that gives none, from a lookup of this machine's host name. The result is an
    ''' empty string if neither lookup yields an IPv4 address.
    ''' </summary>
    Public Function GetIP4Address() As String
        Dim IP4Address As String = String.Empty

        If EkFunctions.IsContextValid Then
            ' Obtain Remote IPv4 address
            For Each IPA As IPAddress In Dns.GetHostAddresses(System.Web.HttpContext.Current.Request.UserHostAddress)
                ' The family is compared by name: "InterNetwork" is IPv4, so IPv6 entries are
                ' skipped, and the first IPv4 entry wins.
                If IPA.AddressFamily.ToString() = "InterNetwork" Then
                    IP4Address = IPA.ToString()
                    Exit For
                End If
            Next
        End If

        ' An empty value means there is no valid HTTP context or the request address resolved to
        ' no IPv4 address, so the fallback below runs.
        If IP4Address <> String.Empty Then
            Return IP4Address
        End If

        ' Obtain this Computers IPv4 address
        For Each IPA As IPAddress In Dns.GetHostAddresses(Dns.GetHostName())
            ' Fallback to the server's own first IPv4 address.
            If IPA.AddressFamily.ToString() = "InterNetwork" Then
                IP4Address = IPA.ToString()
                Exit For
            End If
        Next

        Return IP4Address
    End Function

    ''' <summary>
    ''' Reports whether checkIP matches any restriction linked to boardID. Each mask is turned into
    ''' a numeric network mask and subnet, and the check succeeds when the address ANDed with the
    ''' mask equals the subnet. The loop stops at the first match. A board with no restrictions
    ''' returns False.
    ''' </summary>
    Public Function IsIPBanned(ByVal boardID As Long, ByVal checkIP As String) As Boolean
        Dim bReturn As Boolean = False
        Dim aRestrictedIP As RestrictedIP() = Array.CreateInstance(GetType(RestrictedIP), 0)
        Try
            aRestrictedIP = SelectRestrictedIPByBoard(boardID)
            If checkIP = "::1" Then
                ' Localhost IPv6
                checkIP = "127.0.0.1"
            ElseIf checkIP.IndexOf(":") > -1 Then
                checkIP = GetIP4Address()
            End If
            Dim nCheckIP As Long = Str2IP(checkIP.Split("."))

            Dim maskIP As String() = Nothing
            Dim subnet As String() = Nothing
            For fIndex As Integer = 0 To aRestrictedIP.Length - 1
                maskIP = aRestrictedIP(fIndex).IPMask.Split(".")
                subnet = aRestrictedIP(fIndex).IPMask.Split(".")
                For i As Integer = 0 To maskIP.Length - 1
                    If (maskIP(i) = "*") Then
                        maskIP(i) = "0"
                        subnet(i) = "0"
                    Else
                        maskIP(i) = "255"
                    End If

                Next

                Dim nSubnet As Long = Str2IP(subnet)
                Dim nRestrictedIP As Long = Str2IP(maskIP)

                bReturn = ((nCheckIP And nRestrictedIP) = nSubnet)

                If bReturn Then
                    Exit For
                End If
            Next
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (bReturn)
    End Function
    ''' <summary>
    ''' Packs the octets into one number by shifting left 8 bits and ORing in each part, so the
    ''' first part ends up highest. For example, "10","0","0","1" gives 10×16777216 + 1 = 167772161.
    ''' Long.Parse throws on any part that is not a number, such as an unreplaced "*".
    ''' </summary>
    Private Function Str2IP(ByVal ip As String()) As Long
        Dim ipReturn As Long = 0
        For i As Integer = 0 To ip.Length - 1
            ipReturn = ipReturn << 8
            ipReturn = ipReturn Or Long.Parse(ip(i))
        Next
        Return (ipReturn)
    End Function
#End Region
#Region "Replace Word"
    ''' <summary>
    ''' Saves a replace word or emoticon and then rebuilds its board links. Old links are deleted
    ''' and one link is added per AppliesTo entry, so the list given fully replaces the earlier
    ''' board set. A null or empty list is rejected before anything is stored.
    ''' </summary>
    Public Function AddEditReplaceWord(ByVal rwReplace As ReplaceWord, ByVal isEmoticon As Boolean) As ReplaceWord
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            If Not (rwReplace.AppliesTo Is Nothing) Then
                If rwReplace.AppliesTo.Length > 0 Then
                    rwReplace = dataIO.AddEditReplaceWord(rwReplace, isEmoticon)
                    ' This runs after the save, because the word's ID is only known from the
                    ' returned record.
                    dataIO.DeleteAppliesToByObject(rwReplace.ID, EkEnumeration.CMSObjectTypes.ReplaceWord)
                    For fIndex As Integer = 0 To rwReplace.AppliesTo.Length - 1
                        dataIO.AddAppliesTo(rwReplace.AppliesTo(fIndex).Id, EkEnumeration.CMSObjectTypes.DiscussionBoard, rwReplace.ID, EkEnumeration.CMSObjectTypes.ReplaceWord)
                    Next
                Else
                    ' The error text is looked up through GetMessage using this key, rather than
                    ' being a literal message.
                    Dim sMsg As String = "com:add replace word no board select"
                    Throw (New Exception(GetMessage(sMsg)))
                End If
            Else
                Dim sMsg As String = "com:add replace word no board select"
                Throw (New Exception(GetMessage(sMsg)))
            End If
            Return (rwReplace)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return (rwReplace)
        End Try
    End Function
    Public Sub DeleteReplaceWord(ByVal id As Long)
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            dataIO.DeleteReplaceWord(id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Function SelectReplaceWord(ByVal id As Long, ByVal isEmoticon As Boolean) As ReplaceWord()
        Dim rwReturn As ReplaceWord() = Array.CreateInstance(GetType(ReplaceWord), 0)
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            rwReturn = dataIO.SelectReplaceWord(id, isEmoticon)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (rwReturn)
    End Function
    ''' <summary>
    ''' ReplaceWords passes the request's content language when it is positive, and 0 otherwise.
    ''' </summary>
    Public Function SelectReplaceWordByBoard(ByVal Boardid As Long, Optional ByVal LanguageID As Integer = 0) As ReplaceWord()
        Dim rwReturn As ReplaceWord() = Array.CreateInstance(GetType(ReplaceWord), 0)
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            rwReturn = dataIO.SelectReplaceWordByBoard(Boardid, LanguageID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (rwReturn)
    End Function
    Public Function SelectEmoticons() As ReplaceWord()
        Dim rwReturn As ReplaceWord() = Array.CreateInstance(GetType(ReplaceWord), 0)
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            rwReturn = dataIO.SelectEmoticons()
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (rwReturn)
    End Function
    ''' <summary>
    ''' Uses the board object type, so the board's replace words are applied first and emoticons
    ''' after.
    ''' </summary>
    Public Function ReplaceWordsForBoardReplies(ByVal SearchText As String, ByVal board_id As Long) As String

        Return ReplaceWords(SearchText, board_id, CMSObjectTypes.DiscussionBoard)

    End Function
    ''' <summary>
    ''' BlogPost has no case in ReplaceWords, so only the emoticon list is applied to blog comments.
    ''' </summary>
    Public Function ReplaceWordsForBlogComments(ByVal SearchText As String, ByVal blog_id As Long) As String
        Return ReplaceWords(SearchText, blog_id, CMSObjectTypes.BlogPost)
    End Function
    ''' <summary>
    ''' Applies the object's replace words and then every emoticon to the text, ignoring case. Only
    ''' DiscussionBoard and DiscussionForum load a word list; for other types aReplace stays empty
    ''' and only emoticons are replaced. Emoticons run second, so a word replacement can produce
    ''' text that an emoticon rule then matches.
    ''' </summary>
    Public Function ReplaceWords(ByVal SearchText As String, ByVal obj_id As Long, ByVal obj_type As CMSObjectTypes) As String
        Dim sTemp As String = SearchText
        Dim aReplace As ReplaceWord() = Array.CreateInstance(GetType(ReplaceWord), 0)
        Dim flagPattern As Text.RegularExpressions.RegexOptions = Text.RegularExpressions.RegexOptions.IgnoreCase
        Try
            Select Case obj_type
                Case CMSObjectTypes.DiscussionBoard, CMSObjectTypes.DiscussionForum
                    If (m_RequestInfo.ContentLanguage > 0) Then
                        aReplace = SelectReplaceWordByBoard(obj_id, m_RequestInfo.ContentLanguage)
                    Else
                        aReplace = SelectReplaceWordByBoard(obj_id, 0)
                    End If
            End Select

            'replace words
            sTemp = pReplaceWords(aReplace, sTemp, flagPattern)

            'now, replace emotacons
            aReplace = SelectEmoticons()
            'replace words
            sTemp = pReplaceWords(aReplace, sTemp, flagPattern)

        Catch ex As Exception
        End Try
        ' Any error in the block above is swallowed, and the text is returned as far as it had
        ' been replaced, possibly unchanged.
        Return (sTemp)
    End Function
    ''' <summary>
    ''' Runs each ReplaceWord entry over the text in array order, each entry working on the output
    ''' of the previous one. An entry whose pattern fails, for example an invalid regex in OldWord,
    ''' is skipped by the inner Catch, and the rest still run.
    ''' </summary>
    Private Function pReplaceWords(ByVal aReplace As ReplaceWord(), ByVal strReturn As String, ByVal options As RegexOptions) As String
        Try
            For tIndex As Integer = 0 To aReplace.Length - 1

                Try
                    If (aReplace(tIndex).IsRegex) Then
                        ' Regex entries use OldWord as written, plus a negative lookahead that
                        ' rejects a match followed by a ">" before any "<". This keeps matches
                        ' inside an HTML tag, such as an earlier emoticon's img attributes, from
                        ' being replaced.
                        strReturn = Regex.Replace(strReturn, Convert.ToString(aReplace(tIndex).OldWord) & "(?![^<>]*>)", ConditionalMakeImage(Convert.ToString(aReplace(tIndex).NewWord), aReplace(tIndex).IsEmoticon), options)
                    Else
                        ' Plain entries are wrapped in "\b" so only whole words match. For
                        ' example, "bad" changes in "so bad" but not in "badge". OldWord is not
                        ' escaped, so any regex characters in it keep their meaning.
                        strReturn = Regex.Replace(strReturn, "\b" & Convert.ToString(aReplace(tIndex).OldWord) & "\b", ConditionalMakeImage(Convert.ToString(aReplace(tIndex).NewWord), aReplace(tIndex).IsEmoticon), options)
                    End If
                Catch
                End Try
            Next tIndex
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (strReturn)
    End Function
    ''' <summary>
    ''' Returns plain replacement text unchanged. For emoticons it builds an img tag: a value
    ''' containing "/" is used as the src as is, and any other value is treated as a file name under
    ''' the application's threadeddisc/emoticons folder. For example, "smile.gif" becomes src
    ''' ApplicationPath + "threadeddisc/emoticons/smile.gif".
    ''' </summary>
    Private Function ConditionalMakeImage(ByVal val As String, ByVal isEmoticon As Boolean) As String
        If (Not isEmoticon) Then
            Return (val)
        Else
            If (val.IndexOf("/") > -1) Then
                Return ("<img src=""" & val & """ />")
            Else
                Return ("<img src=""" & m_RequestInfo.ApplicationPath & "threadeddisc/emoticons/" & val & """ />")
            End If
        End If
    End Function
#End Region
#Region "Post"
    ''' <summary>
    ''' Passes the topic and both forum ids to the data layer in one call. The same wrapper pattern
    ''' serves UpdateTopicSummary below.
    ''' </summary>
    Public Sub DoMoveThreadAccounting(ByVal TopicID As Long, ByVal SourceForumID As Long, ByVal TargetForumID As Long)
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            dataIO.DoMoveThreadAccounting(TopicID, SourceForumID, TargetForumID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub UpdateTopicSummary(ByVal TopicID As Long, ByVal summary As String)
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            dataIO.UpdateTopicSummary(TopicID, summary)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
#End Region
#Region "Rank"
    ''' <summary>
    ''' Moves a user to a new rank. The old rank link is deleted only when oldrankid is positive, so
    ''' passing 0 just adds the new link.
    ''' </summary>
    Public Sub UpdateUserRank(ByVal oldrankid As Long, ByVal newrankid As Long, ByVal userid As Long)
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            If (oldrankid > 0) Then
                dataIO.DeleteAppliesTo(oldrankid, EkEnumeration.CMSObjectTypes.UserRank, userid, EkEnumeration.CMSObjectTypes.User)
            End If
            dataIO.AddAppliesTo(newrankid, EkEnumeration.CMSObjectTypes.UserRank, userid, EkEnumeration.CMSObjectTypes.User)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Finds the rank the user's post count qualifies for and relinks the user to it. The ranks are
    ''' walked in the order SelectUserRankByBoard returns them, and each qualifying rank is
    ''' remembered as NewRank. At the first rank whose Posts exceeds the count, NewRank is applied.
    ''' If no rank exceeds the count, the last entry is applied. Ranks with Posts of -1 are not
    ''' earned through post counts. Example: ranks A:0, B:10, C:50 and a user on A with 12 posts. A
    ''' qualifies but is current, B qualifies, C needs 50, so the A link is deleted and B is linked.
    ''' </summary>
    Public Sub RecalculateRank(ByVal userid As Long, ByVal topicid As Long)
        Dim nofPosts As Integer = 0
        Dim boardid As Long = 0
        Dim NewRank As Long = 0
        Dim RankID As Long = 0
        Dim aRank As UserRank() = Array.CreateInstance(GetType(UserRank), 0)
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            ' boardid and nofPosts start at 0 and are passed to the data call with topicid. The
            ' rank lookups below use whatever boardid holds afterwards.
            dataIO.GetNumberofPosts(userid, boardid, nofPosts, topicid)
            RankID = dataIO.SelectRankforUser(boardid, userid)
            aRank = dataIO.SelectUserRankByBoard(boardid)
            For fIndex As Integer = 0 To aRank.Length - 1
                ' The user's current rank has Posts of -1, so no recalculation happens even if the
                ' count qualifies for another rank.
                If (RankID = aRank(fIndex).ID And aRank(fIndex).Posts = -1) Then
                    'rank has been set to this user by admin, we're done
                    Exit For
                Else
                    ' This is a qualifying rank other than the current one. Reaching it on the
                    ' last entry applies it at once, because no later, higher threshold will end
                    ' the loop.
                    If (nofPosts >= aRank(fIndex).Posts And aRank(fIndex).Posts > -1 And Not (RankID = aRank(fIndex).ID)) Then

                        NewRank = aRank(fIndex).ID
                        If (fIndex = aRank.Length - 1) Then
                            'we're at the highest rank
                            If (RankID <> NewRank) Then
                                dataIO.DeleteAppliesTo(RankID, EkEnumeration.CMSObjectTypes.UserRank, userid, EkEnumeration.CMSObjectTypes.User)
                            End If
                            dataIO.AddAppliesTo(NewRank, EkEnumeration.CMSObjectTypes.UserRank, userid, EkEnumeration.CMSObjectTypes.User)
                        End If
                    Else
                        ' This is the first threshold the user has not reached. The best rank
                        ' found so far is applied, and the walk ends. If NewRank is still 0 at
                        ' this point, nothing is changed.
                        If (aRank(fIndex).Posts > nofPosts) Then

                            'place user in selectd new rank
                            If (NewRank > 0) Then
                                If (RankID <> NewRank) Then
                                    dataIO.DeleteAppliesTo(RankID, EkEnumeration.CMSObjectTypes.UserRank, userid, EkEnumeration.CMSObjectTypes.User)
                                End If
                                dataIO.AddAppliesTo(NewRank, EkEnumeration.CMSObjectTypes.UserRank, userid, EkEnumeration.CMSObjectTypes.User)
                            End If
                            Exit For

                        ElseIf (aRank(fIndex).Posts > -1) Then
                            ' This is the user's current rank and it still qualifies. If it is the
                            ' last entry, its link is written again, and no delete is needed
                            ' because RankID equals NewRank.
                            NewRank = aRank(fIndex).ID
                            If (fIndex = aRank.Length - 1 And NewRank > 0) Then
                                If (RankID <> NewRank) Then
                                    dataIO.DeleteAppliesTo(RankID, EkEnumeration.CMSObjectTypes.UserRank, userid, EkEnumeration.CMSObjectTypes.User)
                                End If
                                dataIO.AddAppliesTo(NewRank, EkEnumeration.CMSObjectTypes.UserRank, userid, EkEnumeration.CMSObjectTypes.User)
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Saves a rank and replaces its board links with the AppliesTo list, which must be non-empty.
    ''' A StartGroup rank is saved with Posts 0. Links are rebuilt after the save so the returned ID
    ''' is used.
    ''' </summary>
    Public Function AddEditUserRank(ByVal urRank As UserRank) As UserRank
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            If Not (urRank.AppliesTo Is Nothing) Then
                If urRank.AppliesTo.Length > 0 Then
                    'make sure that a rank object cannot have post count, when it is used to group!
                    If urRank.StartGroup Then
                        urRank.Posts = 0
                    End If
                    urRank = dataIO.AddEditUserRank(urRank)
                    ' Old board links are removed first, so boards left out of AppliesTo lose the
                    ' rank.
                    dataIO.DeleteAppliesToByObject(urRank.ID, EkEnumeration.CMSObjectTypes.UserRank)
                    For fIndex As Integer = 0 To urRank.AppliesTo.Length - 1
                        dataIO.AddAppliesTo(urRank.AppliesTo(fIndex).Id, EkEnumeration.CMSObjectTypes.DiscussionBoard, urRank.ID, EkEnumeration.CMSObjectTypes.UserRank)
                    Next
                Else
                    Throw (New Exception("A user rank needs to apply to at least one board."))
                End If
            Else
                Throw (New Exception("A user rank needs to apply to at least one board."))
            End If
            Return (urRank)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return (urRank)
        End Try
    End Function
    Public Sub DeleteUserRank(ByVal id As Long)
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            dataIO.DeleteUserRank(id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Function SelectUserRank(ByVal id As Long) As UserRank()
        Dim urReturn As UserRank() = Array.CreateInstance(GetType(UserRank), 0)
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            urReturn = dataIO.SelectUserRank(id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (urReturn)
    End Function
    ''' <summary>
    ''' Looks up a single user on a board by passing rank 0, and returns the first match. If there
    ''' is no match, a new empty UserData is returned instead of Nothing.
    ''' </summary>
    Public Function SelectUserWithRank(ByVal uid As Long, ByVal boardid As Long) As UserData
        Dim uaReturns As UserData() = Array.CreateInstance(GetType(UserData), 0)
        Dim uReturn As New UserData
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            uaReturns = dataIO.SelectUsersByRank(0, uid, boardid)
            If (uaReturns.Length > 0) Then
                uReturn = uaReturns(0)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (uReturn)
    End Function
    Public Function SelectUserRankByBoard(ByVal Boardid As Long) As UserRank()
        Dim urReturn As UserRank() = Array.CreateInstance(GetType(UserRank), 0)
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            urReturn = dataIO.SelectUserRankByBoard(Boardid)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (urReturn)
    End Function

    ''' <summary>
    ''' Lists a rank's users by passing 0 for the user and board filters. SelectUserWithRank instead
    ''' fixes those two and leaves the rank at 0.
    ''' </summary>
    Public Function SelectUsersByRank(ByVal rankID As Long) As UserData()
        Dim ret As UserData() = Array.CreateInstance(GetType(UserData), 0)
        Try
            Dim dataIO As New EkContentRW(m_RequestInfo)
            ret = dataIO.SelectUsersByRank(rankID, 0, 0)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (ret)
    End Function

#End Region
#Region "EkTask"
    ''' <summary>
    ''' Calls the three-argument overload with Nothing as the last argument.
    ''' </summary>
    Public Sub NotifyModerators(ByVal Reply As EkTask, ByVal noticetype As String)
        NotifyModerators(Reply, noticetype, Nothing)
    End Sub


#End Region
#End Region 'Discussion Board Methods
End Class 'content End Class
