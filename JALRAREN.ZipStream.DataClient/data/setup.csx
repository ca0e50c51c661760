// Makes the sample ZalvaRa.db from ZalvaRa.sql ($ZALVARA_SQL) through FeedManager, one statement
// at a time. Run by stubs/setup.sh from the DataClient output folder.
using System.IO;
using JALRAREN.ZipStream.DataClient;

using (var feedManager = new FeedManager())
{
    foreach (var statement in File.ReadAllText(Environment.GetEnvironmentVariable("ZALVARA_SQL")).Split(';'))
        if (statement.Trim().Length > 0)
            feedManager.ExecuteSql(statement);
    // ExecuteSql logs failures instead of throwing, so the log and the rows tell whether it worked.
    var log = File.ReadAllText("/usr/share/JALRARENTechnologies/ZalvaRa/ZalvaRaService.log");
    var zipCodes = feedManager.ExecuteSql("SELECT COUNT(*) FROM JALRARENZipCode").Rows;
    if (log.Contains("Error") || zipCodes.Count == 0 || Convert.ToInt32(zipCodes[0][0]) == 0)
    {
        Console.Error.WriteLine("ZalvaRa.db was not made:\n" + log);
        Environment.Exit(1);
    }
    Console.WriteLine("ZalvaRa.db made with {0} ZIP code rows.", zipCodes[0][0]);
}
