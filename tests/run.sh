#!/usr/bin/env bash
# Builds and runs all tests.
set -u
cd "$(dirname "$0")/.."
dotnet test tests
