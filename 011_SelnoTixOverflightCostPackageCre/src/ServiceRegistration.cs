/*
 * Registers DefaultXmlDataSetSerializer as the single shared IXmlDataSetSerializer, which its
 * thread-safe serializer cache allows.
 */
using SelnoTix.OverflightCost.DataSet.Core;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.DependencyInjection;

namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    public static class ServiceRegistration
    {
        public static void AddDataSetSerializer(this IServiceCollection services, IConfiguration configuration)
        {
            services.AddSingleton<IXmlDataSetSerializer, DefaultXmlDataSetSerializer>();
        }
    }
}
