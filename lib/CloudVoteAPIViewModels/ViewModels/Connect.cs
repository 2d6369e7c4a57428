namespace CloudVoteAPIViewModels.ViewModels.Connect
{
    /// <summary>
    /// The signed-in user as the token request returns it.
    /// </summary>
    public class LoginAPIResponseModel
    {
        public string Token { get; set; }
        public string UserId { get; set; }
    }

    /// <summary>
    /// A two-factor, recovery or authenticator-app code sent for verification.
    /// </summary>
    public class TwoFALoginViewModelAPI
    {
        public string Code { get; set; }
    }

    /// <summary>
    /// A desktop build as the build queries return it.
    /// </summary>
    public class EZVoteConnectBuildViewModel
    {
    }
}
