using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Xunit;

// ObjectFactory reads its configuration sections once, when first used; the tests share it.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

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

    public class ObjectFactoryTests
    {
        [Fact]
        public void ConfiguredStrategiesFollowTheBuiltInsWithoutDuplicates()
        {
            var strategies = ObjectFactory.GetStrategyList<TodoListStrategy>("TodoList");

            Assert.Equal(new[] { typeof(CmsTodoListStrategy), typeof(ExtraTodoListStrategy) }, strategies.Select(s => s.GetType()));
        }

        [Fact]
        public void AnObjectWithoutConfiguredStrategiesGetsOnlyItsBuiltIns()
        {
            var strategies = ObjectFactory.GetStrategyList<TaskStrategy>("Task");

            Assert.Equal(new[] { typeof(CmsTaskStrategy) }, strategies.Select(s => s.GetType()));
        }

        [Fact]
        public void ResolvesTheInterfaceMappedInTheUnitySection()
        {
            Assert.IsType<TestRequestInfoProvider>(ObjectFactory.GetRequestInfoProvider());
            Assert.True(ObjectFactory.IsRegistered(typeof(IRequestInfoProvider)));
        }
    }
}
