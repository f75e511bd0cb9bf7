/*
 * Credentials and account for one user; Config keys its caches by UserName, and the retriever
 * sends UserName and Password for every token.
 */
namespace SelnoTix.Business.Configuration
{
    public class User
    {
        public User(string userName, string password, Account account)
        {
            UserName = userName;
            Password = password;
            Account = account;
        }

        public string UserName { get; set; }
        public string Password { get; set; }
        public Account Account { get; set; }
    }
}
