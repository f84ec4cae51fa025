using Microsoft.AspNetCore.Builder;

namespace WebApi
{
    public static class Bea
    {
        public static void Map(WebApplication app)
        {
        }
    }
}
