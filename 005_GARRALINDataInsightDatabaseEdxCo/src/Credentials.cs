/*
 * Holds a login and password that can be cleared, tested for blankness and copied.
 */
namespace GARRALIN.DataInsight.Database.Edx.Contracts
{
    public class Credentials : ICredentials
    {
        public string Login { get; set; }
        public string Password { get; set; }
        public bool AreEmpty
        {
            // True only if both are null, empty or whitespace.
            get { return Login.IsBlank() && Password.IsBlank(); }
        }

        public void Clear()
        {
            // After Clear, AreEmpty is true.
            Login = null;
            Password = null;
        }

        public ICredentials Copy()
        {
            return new Credentials
            {
                Login = Login,
                Password = Password,
            };
        }
    }
}
