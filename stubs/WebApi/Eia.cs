using Microsoft.AspNetCore.Builder;

namespace WebApi
{
    public static class Eia
    {
        public static void Map(WebApplication app)
        {
        }
    }
}
