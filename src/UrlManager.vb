''' <summary>
''' Builds the checkout URLs used elsewhere from one fixed set of hosts. The single Instance is
''' created by the shared initializer, and the private constructor joins a host constant with a path
''' or query template into three instance fields. Both environment flags are set to False there, so
''' the production hosts are always the ones chosen. The getters then fill those templates with
''' String.Format or plain concatenation, inserting arguments without encoding.
''' </summary>
Class UrlManager
    Private CHECKOUT_COMPLETE_POLL_URL As String = ""
    Private INITIAL_PAGE_URL As String = ""
    Private SIMPLE_CHECKOUT_URL As String = ""

    Private Const DEV_CHECKOUT_COMPLETE_POLL_URL As String = "https://checkout.development.paddle-internal.com/"
    Private Const DEV_INITIAL_PAGE_URL As String = "https://cdn.paddle.com/sdk/checkout-dev.html"
    Private Const DEV_SIMPLE_CHECKOUT_URL As String = "https://dev-buy.paddle.com/"

    Private Const STAGING_CHECKOUT_COMPLETE_POLL_URL As String = "https://checkout.staging.paddle-internal.com/"
    Private Const STAGING_INITIAL_PAGE_URL As String = "https://cdn.paddle.com/sdk/checkout-staging.html"
    Private Const STAGING_SIMPLE_CHECKOUT_URL As String = "https://staging-buy.paddle.com/"

    Private Const PROD_CHECKOUT_COMPLETE_POLL_URL As String = "https://checkout.paddle.com/"
    Private Const PROD_INITIAL_PAGE_URL As String = "https://cdn.paddle.com/sdk/checkout.html"
    Private Const PROD_SIMPLE_CHECKOUT_URL As String = "https://pay.paddle.com/"

    Private Const CHECKOUT_COMPLETE_PARAMS As String = "api/1.0/order?checkout_id="
    Private Const INITIAL_PAGE_PARAMS As String = "?vendor_id={0}&application_name={1}&bundle_identifier={2}&application_version={3}&sdk_version={4}&sdk_platform=windows&passthrough_base64=true"
    Private Const SIMPLE_CHECKOUT_PARAMS As String = "checkout/{0}"

    ''' <summary>
    ''' The private constructor plus this shared instance keep a single UrlManager for the process.
    ''' </summary>
    Shared ReadOnly Property Instance As UrlManager = New UrlManager()

    Private Sub New()

        Dim isDev As Boolean = False
        Dim isStaging As Boolean = False

        If isDev Then
            CHECKOUT_COMPLETE_POLL_URL = String.Format("{0}{1}", DEV_CHECKOUT_COMPLETE_POLL_URL, CHECKOUT_COMPLETE_PARAMS)
            INITIAL_PAGE_URL = String.Format("{0}{1}", DEV_INITIAL_PAGE_URL, INITIAL_PAGE_PARAMS)
            SIMPLE_CHECKOUT_URL = String.Format("{0}{1}", DEV_SIMPLE_CHECKOUT_URL, SIMPLE_CHECKOUT_PARAMS)
        ElseIf isStaging Then
            CHECKOUT_COMPLETE_POLL_URL = String.Format("{0}{1}", STAGING_CHECKOUT_COMPLETE_POLL_URL, CHECKOUT_COMPLETE_PARAMS)
            INITIAL_PAGE_URL = String.Format("{0}{1}", STAGING_INITIAL_PAGE_URL, INITIAL_PAGE_PARAMS)
            SIMPLE_CHECKOUT_URL = String.Format("{0}{1}", STAGING_SIMPLE_CHECKOUT_URL, SIMPLE_CHECKOUT_PARAMS)
        Else
            CHECKOUT_COMPLETE_POLL_URL = String.Format("{0}{1}", PROD_CHECKOUT_COMPLETE_POLL_URL, CHECKOUT_COMPLETE_PARAMS)
            INITIAL_PAGE_URL = String.Format("{0}{1}", PROD_INITIAL_PAGE_URL, INITIAL_PAGE_PARAMS)
            SIMPLE_CHECKOUT_URL = String.Format("{0}{1}", PROD_SIMPLE_CHECKOUT_URL, SIMPLE_CHECKOUT_PARAMS)
        End If


    End Sub


    ''' <summary>
    ''' For productId 123 the result is the production pay host followed by checkout/123.
    ''' </summary>
    Public Function GetCheckoutPageUrl(productId As String) As String
        Return String.Format(SIMPLE_CHECKOUT_URL, productId)
    End Function

    ''' <summary>
    ''' The five arguments fill {0} to {4} in order: vendor, application name, bundle, application
    ''' version and SDK version; sdk_platform and passthrough_base64 stay fixed.
    ''' </summary>
    Public Function GetPaddleSdkInitialPageUrl(vendorId As String, appName As String, bundleName As String, appVersion As String, sdkVersion As String) As String
        Return String.Format(INITIAL_PAGE_URL, vendorId, appName, bundleName, appVersion, sdkVersion)
    End Function

    ''' <summary>
    ''' Appends the id after checkout_id= as is; PollForOrder opens this URL.
    ''' </summary>
    Public Function GetCheckoutCompleterPollUrl(transactionId As String) As String
        Return CHECKOUT_COMPLETE_POLL_URL & transactionId
    End Function
End Class
