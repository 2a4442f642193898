/*
 * Produces account enumerators for the profile given to SetProfile; each GetEnumerator call
 * enumerates that profile's accounts afresh, so SetProfile must come first.
 */
namespace Valvalin.ThunderBird
{
    public class ThunderBirdAccounts : IAccounts
    {
        private ClientProfile profile;

        public ThunderBirdAccounts() { }

        public void SetProfile(ClientProfile p)
        {
            profile = p;
        }

        public IAccountsEnumerator GetEnumerator()
        {
            ThunderBirdAccountsEnumerator enumerator = new ThunderBirdAccountsEnumerator();
            enumerator.EnumAccounts(profile);
            return enumerator;
        }
    }
}
