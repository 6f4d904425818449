/*
 * Holds one login's state under a fixed key: domain, user name, password, attempt counts and flags
 * for cached credentials or cancellation, with ToString returning the key.
 */
using DraraVan.Connectors.UserStates;

namespace DraraVan.Connectors.UserStates
{
    public class Authorization
    {

        public const int cMaxAttempts = 4;

        public string Key { get { return mKey; } }

        string mKey = "";

        public string Domain { get; set; }

        public string Username { get; set; }

        public string Password { get; set; }

        public int MaxAttempts { get; set; }

        public int Attempts { get; set; }

        public bool UseCachedCredentials { get; set; }

        public bool Cancelled { get; set; }

        public Authorization(string key)
        {
            mKey = key;
            // Each new instance allows four attempts unless MaxAttempts is changed.
            MaxAttempts = cMaxAttempts;
        }

        public override string ToString()
        {
            return mKey;
        }

        }
}
