// Stand-in for Internet Explorer's automation object (SHDocVw): it receives the address that it
// is sent and reports it on standard error.
namespace SHDocVw
{
    public class InternetExplorerClass
    {
        public bool Visible { get; set; }

        public void Navigate(string address)
        {
            System.Console.Error.WriteLine("Internet Explorer: " + address);
        }
    }
}
