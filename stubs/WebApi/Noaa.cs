using Microsoft.AspNetCore.Builder;

namespace WebApi
{
    public static class Noaa
    {
        public static void Map(WebApplication app)
        {
        }
    }
}
