/*
 * Carries login credentials; data annotations mark both the access key and the password as
 * required.
 */
using System.ComponentModel.DataAnnotations;

namespace MelreTor.ViewModels.Authentication {
    public class LoginViewModel {
        [Required]
        public string AccessKey { get; set; }
        [Required]
        public string Password { get; set; }
    }
}
