using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Xunit;

namespace Jallavik.Cms.Tests
{
    /// <summary>
    /// The request information provider that App.config maps in the Unity section.
    /// </summary>
    public class TestRequestInfoProvider : IRequestInfoProvider
    {
        public EkRequestInformation GetRequestInformation()
        {
            return new EkRequestInformation();
        }
    }

    /// <summary>
    /// A plug-in strategy that App.config registers in the objectFactory section.
    /// </summary>
    public class ExtraTodoListStrategy : TodoListStrategy
    {
    }

    /// <summary>
    /// Has ObjectFactory read its sections (container and strategies), and the cache its provider,
    /// before any test runs: under
    /// Mono the first use of HttpRuntime (PBXmlSerializer's serializer cache, EkMessageHelper's
    /// application path) hands ConfigurationManager over to the web configuration system, which
    /// reads no App.config.
    /// </summary>
    public class ObjectFactoryFixture
    {
        public ObjectFactoryFixture()
        {
            ObjectFactory.GetStrategyList<TodoListStrategy>("TodoList");
            var provider = Jallavik.Cms.Caching.Provider.CacheProviderManager.Provider;
        }
    }

    [CollectionDefinition("ObjectFactory")]
    public class ObjectFactoryCollection : ICollectionFixture<ObjectFactoryFixture>
    {
    }

    [Collection("ObjectFactory")]
    public class ObjectFactoryTests
    {
        [Fact]
        public void ConfiguredStrategiesFollowTheBuiltInsWithoutDuplicates()
        {
            var strategies = ObjectFactory.GetStrategyList<TodoListStrategy>("TodoList");

            Assert.Equal(new[] { typeof(CmsTodoListStrategy), typeof(ExtraTodoListStrategy) }, strategies.Select(s => s.GetType()));
            // An object that the section does not name gets only its built-ins.
            Assert.Equal(new[] { typeof(CmsTaskStrategy) }, ObjectFactory.GetStrategyList<TaskStrategy>("Task").Select(s => s.GetType()));
        }

        [Fact]
        public void ResolvesTheInterfaceMappedInTheUnitySection()
        {
            Assert.IsType<TestRequestInfoProvider>(ObjectFactory.GetRequestInfoProvider());
            Assert.True(ObjectFactory.IsRegistered(typeof(IRequestInfoProvider)));
        }
    }
}
