CREATE TABLE RefReports (ReportSource int, ReportText nvarchar(100));
CREATE TABLE RefReports_Data (ReportSource int, DataText nvarchar(255));
CREATE TABLE RefReports_Filters (RptDataReportName nvarchar(100), FilterText nvarchar(255));
CREATE TABLE RefReports_Sorts (RptDataReportName nvarchar(100), SortText nvarchar(255));
