using System;
using System.Globalization;
using System.Threading;

// Runs a call with the thread's culture set to one that writes decimal commas (de-DE), then puts
// the thread's culture back.
static class CommaCulture
{
    public static T Run<T>(Func<T> call)
    {
        CultureInfo culture = Thread.CurrentThread.CurrentCulture;
        Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
        try { return call(); }
        finally { Thread.CurrentThread.CurrentCulture = culture; }
    }

    public static void Run(Action call) => Run(() => { call(); return 0; });
}
