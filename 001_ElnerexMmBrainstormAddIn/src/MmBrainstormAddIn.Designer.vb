Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  The add-in's strings: captions, file names, dialog texts and messages.
    '''</summary>
    Friend Class MmBrainstormAddIn

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Elnerex.MmBrainstormAddIn.MmBrainstormAddIn", GetType(MmBrainstormAddIn).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property CardsFilePath() As String
            Get
                Return ResourceManager.GetString("CardsFilePath")
            End Get
        End Property

        Friend Shared ReadOnly Property MAError() As String
            Get
                Return ResourceManager.GetString("MAError")
            End Get
        End Property

        Friend Shared ReadOnly Property btnDelete() As String
            Get
                Return ResourceManager.GetString("btnDelete")
            End Get
        End Property

        Friend Shared ReadOnly Property btnDots() As String
            Get
                Return ResourceManager.GetString("btnDots")
            End Get
        End Property

        Friend Shared ReadOnly Property btnFocusOnSelectedChallenge() As String
            Get
                Return ResourceManager.GetString("btnFocusOnSelectedChallenge")
            End Get
        End Property

        Friend Shared ReadOnly Property btnPreview() As String
            Get
                Return ResourceManager.GetString("btnPreview")
            End Get
        End Property

        Friend Shared ReadOnly Property cardNewCard() As String
            Get
                Return ResourceManager.GetString("cardNewCard")
            End Get
        End Property

        Friend Shared ReadOnly Property cboCardTypeItem0() As String
            Get
                Return ResourceManager.GetString("cboCardTypeItem0")
            End Get
        End Property

        Friend Shared ReadOnly Property cboCardTypeItem1() As String
            Get
                Return ResourceManager.GetString("cboCardTypeItem1")
            End Get
        End Property

        Friend Shared ReadOnly Property cboCardTypeItem2() As String
            Get
                Return ResourceManager.GetString("cboCardTypeItem2")
            End Get
        End Property

        Friend Shared ReadOnly Property connectImage1() As String
            Get
                Return ResourceManager.GetString("connectImage1")
            End Get
        End Property

        Friend Shared ReadOnly Property connectName() As String
            Get
                Return ResourceManager.GetString("connectName")
            End Get
        End Property

        Friend Shared ReadOnly Property ecCancel_Button() As String
            Get
                Return ResourceManager.GetString("ecCancel_Button")
            End Get
        End Property

        Friend Shared ReadOnly Property ecOK_Button() As String
            Get
                Return ResourceManager.GetString("ecOK_Button")
            End Get
        End Property

        Friend Shared ReadOnly Property errorCardCreate() As String
            Get
                Return ResourceManager.GetString("errorCardCreate")
            End Get
        End Property

        Friend Shared ReadOnly Property errorCardDelete() As String
            Get
                Return ResourceManager.GetString("errorCardDelete")
            End Get
        End Property

        Friend Shared ReadOnly Property errorCardIndex() As String
            Get
                Return ResourceManager.GetString("errorCardIndex")
            End Get
        End Property

        Friend Shared ReadOnly Property errorCardType() As String
            Get
                Return ResourceManager.GetString("errorCardType")
            End Get
        End Property

        Friend Shared ReadOnly Property fdlgImageFilter() As String
            Get
                Return ResourceManager.GetString("fdlgImageFilter")
            End Get
        End Property

        Friend Shared ReadOnly Property fdlgOpenImage() As String
            Get
                Return ResourceManager.GetString("fdlgOpenImage")
            End Get
        End Property

        Friend Shared ReadOnly Property fileCards() As String
            Get
                Return ResourceManager.GetString("fileCards")
            End Get
        End Property

        Friend Shared ReadOnly Property frmChallengesTitle() As String
            Get
                Return ResourceManager.GetString("frmChallengesTitle")
            End Get
        End Property

        Friend Shared ReadOnly Property frmEditCardTitle() As String
            Get
                Return ResourceManager.GetString("frmEditCardTitle")
            End Get
        End Property

        Friend Shared ReadOnly Property frmEnterIdeasTitle() As String
            Get
                Return ResourceManager.GetString("frmEnterIdeasTitle")
            End Get
        End Property

        Friend Shared ReadOnly Property imageCardLookS() As String
            Get
                Return ResourceManager.GetString("imageCardLookS")
            End Get
        End Property

        Friend Shared ReadOnly Property imageFolder() As String
            Get
                Return ResourceManager.GetString("imageFolder")
            End Get
        End Property

        Friend Shared ReadOnly Property lblBack() As String
            Get
                Return ResourceManager.GetString("lblBack")
            End Get
        End Property

        Friend Shared ReadOnly Property lblDetails() As String
            Get
                Return ResourceManager.GetString("lblDetails")
            End Get
        End Property

        Friend Shared ReadOnly Property lblFocusWord() As String
            Get
                Return ResourceManager.GetString("lblFocusWord")
            End Get
        End Property

        Friend Shared ReadOnly Property lblFront() As String
            Get
                Return ResourceManager.GetString("lblFront")
            End Get
        End Property

        Friend Shared ReadOnly Property lblPrompt() As String
            Get
                Return ResourceManager.GetString("lblPrompt")
            End Get
        End Property

        Friend Shared ReadOnly Property lblType() As String
            Get
                Return ResourceManager.GetString("lblType")
            End Get
        End Property

        Friend Shared ReadOnly Property mmBrainstormingCmdKeytip() As String
            Get
                Return ResourceManager.GetString("mmBrainstormingCmdKeytip")
            End Get
        End Property

        Friend Shared ReadOnly Property mmChallenge() As String
            Get
                Return ResourceManager.GetString("mmChallenge")
            End Get
        End Property

        Friend Shared ReadOnly Property mmChallengeImage() As String
            Get
                Return ResourceManager.GetString("mmChallengeImage")
            End Get
        End Property

        Friend Shared ReadOnly Property mmCommand2() As String
            Get
                Return ResourceManager.GetString("mmCommand2")
            End Get
        End Property

        Friend Shared ReadOnly Property mmCommand2Image() As String
            Get
                Return ResourceManager.GetString("mmCommand2Image")
            End Get
        End Property

        Friend Shared ReadOnly Property mmIdea() As String
            Get
                Return ResourceManager.GetString("mmIdea")
            End Get
        End Property

        Friend Shared ReadOnly Property mmIdeaImage() As String
            Get
                Return ResourceManager.GetString("mmIdeaImage")
            End Get
        End Property

        Friend Shared ReadOnly Property mmInspiration() As String
            Get
                Return ResourceManager.GetString("mmInspiration")
            End Get
        End Property

        Friend Shared ReadOnly Property mmInspirationImage() As String
            Get
                Return ResourceManager.GetString("mmInspirationImage")
            End Get
        End Property

        Friend Shared ReadOnly Property mmbrainstorm16Image() As String
            Get
                Return ResourceManager.GetString("mmbrainstorm16Image")
            End Get
        End Property

        Friend Shared ReadOnly Property rdoChallenge() As String
            Get
                Return ResourceManager.GetString("rdoChallenge")
            End Get
        End Property

        Friend Shared ReadOnly Property rdoImpulse() As String
            Get
                Return ResourceManager.GetString("rdoImpulse")
            End Get
        End Property

        Friend Shared ReadOnly Property ttbtnDelete() As String
            Get
                Return ResourceManager.GetString("ttbtnDelete")
            End Get
        End Property

        Friend Shared ReadOnly Property ttbtnPreview() As String
            Get
                Return ResourceManager.GetString("ttbtnPreview")
            End Get
        End Property

        Friend Shared ReadOnly Property ttconnect1() As String
            Get
                Return ResourceManager.GetString("ttconnect1")
            End Get
        End Property

        Friend Shared ReadOnly Property ttecCancel_Button() As String
            Get
                Return ResourceManager.GetString("ttecCancel_Button")
            End Get
        End Property

        Friend Shared ReadOnly Property ttecOK_Button() As String
            Get
                Return ResourceManager.GetString("ttecOK_Button")
            End Get
        End Property

        Friend Shared ReadOnly Property xmlBranchComment() As String
            Get
                Return ResourceManager.GetString("xmlBranchComment")
            End Get
        End Property
    End Class
End Namespace
