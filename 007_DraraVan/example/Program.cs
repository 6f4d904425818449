/*
 * A console example that connects to a site, prints its lists and then prints the items of one
 * list. Each asynchronous call's completed event signals one shared AutoResetEvent, and the main
 * thread waits on it for up to 30 seconds. The exit code is 2 for bad usage, 1 for a failed
 * connection or an unknown list, and 0 otherwise.
 */
using System;
using System.Threading;
using DraraVan.Connectors;
using DraraVan.Utilities;

namespace DraraVan.Example
{
    /// <summary>
    /// DraraVan.Example.exe SITEURL [LIST]: connects to a site, prints its lists and the items of
    /// one list (the first, unless one is named).
    /// </summary>
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.Error.WriteLine("usage: DraraVan.Example.exe SITEURL [LIST]");
                return 2;
            }

            // One auto-reset event serves all three calls because they run one after another; each
            // WaitOne consumes the signal it waits for.
            var done = new AutoResetEvent(false);
            var site = new Site(new ActivityReporter(), new Uri(args[0]));
            site.TestConnectionCompleted += s => done.Set();
            site.GetListsCompleted += s => done.Set();

            // Evaluated left to right: a failed start, a 30-second timeout or an unauthorized site
            // each ends with exit code 1.
            if (!site.TestConnection() || !done.WaitOne(30000) || !site.IsAuthorized)
            {
                Console.Error.WriteLine("Could not connect: " + site.Message);
                return 1;
            }

            site.GetLists();
            done.WaitOne(30000);
            Console.WriteLine("Lists of " + site.Uri + ":");
            foreach (List l in site.Lists)
                Console.WriteLine("  {0,-20} {1,-14} {2}", l.DisplayName, l.ListType, l.Description);

            // The list name must match a DisplayName exactly, case included; Find gives null when
            // none does.
            List list = args.Length > 1 ? site.Lists.Find(l => l.DisplayName == args[1]) : site.Lists[0];
            if (list == null)
            {
                Console.Error.WriteLine("No list " + args[1]);
                return 1;
            }

            list.ReadCompleted += s => done.Set();
            list.Read(true);
            done.WaitOne(30000);
            Console.WriteLine("Items of " + list.DisplayName + ":");
            foreach (Item item in list.Items)
                Console.WriteLine("  {0,3} {1,-24} modified {2:yyyy-MM-dd} by {3}", item.ID, item.DisplayName, item.ModifiedOn, item.ModifiedBy);
            return 0;
        }
    }
}
