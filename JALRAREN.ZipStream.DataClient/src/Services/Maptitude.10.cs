using System;

namespace JALRAREN.ZipStream.DataClient.Services
{
    public partial class Maptitude : IDisposable
    {
    }
}
