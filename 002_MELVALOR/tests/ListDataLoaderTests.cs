/*
 * Feeds fixed listing text straight into the Unix and MS-DOS list parsers, with no server, and
 * checks names, sizes, dates, owners and permission codes. It also checks that PortEntry rejects
 * out-of-range port pairs.
 */
using System;
using MELVALOR.IO;
using MELVALOR.Net;
using Xunit;

namespace MELVALOR.Tests
{
    /// <summary>
    /// M4: the list loaders on their own formats, and the port range rule.
    /// </summary>
    public class ListDataLoaderTests
    {
        [Fact]
        public void UnixLoaderReadsFilesDirectoriesAndLinks()
        {
            // Seven lines give five entries: the "." entry and the "total 12" line are dropped, so
            // index 3 is tmp and index 4 is su.
            var datas = new UnixListDataLoader().GetDatas(
                "drwxrwxr-x   2 22       22            4096 Apr 10  2006 zend-guard\r\n" +
                "-rw-r--r--   1 owner    group          123 Jan  5 13:45 read me.txt\r\n" +
                "lrwxrwxrwx   1 owner    group            7 Jan  5  2001 link -> target\r\n" +
                "drwxr-xr-x   2 owner    group         4096 Jan  5  2001 .\r\n" +
                "drwxrwxrwt   2 owner    group         4096 Jan  5  2001 tmp\r\n" +
                "-rwsr-sr-T   1 owner    group          100 Jan  5  2001 su\r\n" +
                "total 12\r\n");
            Assert.Equal(5, datas.Length);
            Assert.True(datas[0].IsDirectory);
            Assert.Equal("zend-guard", datas[0].Name);
            // A line with a year and no time parses to midnight of that day.
            Assert.Equal(new DateTime(2006, 4, 10), datas[0].Date);
            Assert.Equal("775", datas[0].Permission.PermissionCode);
            Assert.False(datas[1].IsDirectory);
            Assert.Equal("read me.txt", datas[1].Name);
            Assert.Equal(123, datas[1].Length);
            Assert.Equal("owner", datas[1].OwnerUser);
            Assert.Equal("group", datas[1].OwnerGroup);
            // A line with a time but no year keeps the hour, and the year chosen must not put the
            // date more than an hour in the future.
            Assert.Equal(13, datas[1].Date.Hour);
            Assert.True(datas[1].Date <= DateTime.Now.AddHours(1));
            Assert.Equal("link", datas[2].Name);
            // sticky, setuid and setgid bits: s and t stand for x as well
            Assert.Equal("777", datas[3].Permission.PermissionCode);
            // In rwsr-sr-T, s counts as x for owner and group, giving 7 and 5. The capital T
            // stands for no execute, so the other digit is r alone, 4, and the code is 754.
            Assert.Equal("754", datas[4].Permission.PermissionCode);
        }

        [Fact]
        public void UnixLoaderReadsJapaneseDates()
        {
            // The Japanese format writes the month and day with 月 and 日 between fields, and the
            // year follows in place of the time.
            var data = new UnixListDataLoader().GetDatas("-rw-r--r--   1 owner    group   10 3月 7日  2005 a.txt")[0];
            Assert.Equal(new DateTime(2005, 3, 7), data.Date);
            Assert.Equal(10, data.Length);
        }

        [Fact]
        public void MsdosLoaderReadsDirectoriesAndSizes()
        {
            // A PM time of 09:08 gives hour 21 and AM 09:10 gives 9. A name may contain a space,
            // and the trailing "broken" line is skipped, leaving two entries.
            var datas = new MsdosListDataLoader().GetDatas("01-02-06  09:08PM       <DIR>          PHP5\r\n01-02-06  09:10AM                   24 read me.txt\r\nbroken");
            Assert.Equal(2, datas.Length);
            Assert.True(datas[0].IsDirectory);
            Assert.Equal("PHP5", datas[0].Name);
            Assert.Equal(21, datas[0].Date.Hour);
            Assert.False(datas[1].IsDirectory);
            Assert.Equal(24, datas[1].Length);
            Assert.Equal("read me.txt", datas[1].Name);
            Assert.Equal(9, datas[1].Date.Hour);
        }

        /// <summary>
        /// A start of 0, a start above the end, and an end above the largest TCP port are each
        /// expected to be refused.
        /// </summary>
        [Theory]
        [InlineData(0, 10)]
        [InlineData(10, 5)]
        [InlineData(10, 70000)]
        public void PortEntryRejectsBadRanges(int start, int end)
        {
            Assert.ThrowsAny<Exception>(() => new PortEntry(start, end));
        }
    }
}
