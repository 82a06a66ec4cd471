create table tblname (ID nchar(10), Name nvarchar(50), Last nvarchar(50), Room nchar(10));
create table tboffinfo (ID nchar(10), Name nvarchar(50), Last nvarchar(50), Room nchar(10));
